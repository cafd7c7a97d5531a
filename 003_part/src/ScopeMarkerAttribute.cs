using System;

/// <summary>
/// Marks a class as a scope of its own; it carries no data.
/// </summary>
[AttributeUsage(AttributeTargets.Class)]
internal sealed class ScopeMarkerAttribute : Attribute
{
}
