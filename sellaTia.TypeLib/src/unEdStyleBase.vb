''' <summary>
''' Parameterless, no-result delegate type, with one code-analysis naming warning suppressed.
''' </summary>
<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1020:AvoidNamespacesWithFewTypes")> _
Public Delegate Sub DataChangedHandler()
