internal static class ByteStreamTransform
{
	/// <summary>
	/// Implement a mild obfuscation algorithm that will defeat simple editors.
	/// The data is changed in place.
	/// </summary>
	/// <param name="dataIn">seed bytes (at least three)</param>
	/// <param name="dout">data to obfuscate.</param>
	/// <returns>obfuscated data</returns>
	internal static byte[] ApplyKeystream(byte[] dataIn, byte[] dout)
	{
		byte dchar = dataIn[1];

		// the starting previous byte is derived from the length of dout and dchar
		int dlength = dout.Length;
		// + binds before ^, giving (dlength + 11) ^ (dchar + 7), so 4 bytes with dchar 0 give 15 ^
		// 7 = 8.
		byte previous = (byte)(dlength + 11 ^ dchar + 7);

		// The seed is a function of the input bytes and the starting previous byte.
		uint seed = (uint)(dataIn[0] | dataIn[2] << 8) + (uint)(previous << 3);
		ushort rand = 0;

		for (int i = 0; i < dlength; ++i)
		{
			// Update the random key every other byte
			if ((i & 1) == 0)
			{
				seed = 214013 * seed + 2531011;

				// this gets the high order 16 bits
				rand = (ushort)(seed >> 16);
			}

			// Even i uses the low byte of rand, odd i the high byte.
			byte key = (byte)rand;
			rand >>= 8;

			byte b = dout[i];
			dout[i] = (byte)(b ^ dchar ^ previous + 3 ^ key);

			// Remember the previous byte in the encoding alg
			previous = b;

		}
		return dout;
	}
}
