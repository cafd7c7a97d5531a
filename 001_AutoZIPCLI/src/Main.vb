''' <summary>
''' Program entry point, which builds a CLI object and calls its Run.
''' </summary>
Module Main

    Sub Main()

		Dim Program As New CLI
		Program.Run()

	End Sub


End Module
