Imports sellaTia.TypeLib
Imports sellaTia.Common

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class sellaTiaObvebexUsek
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The other state fields are declared with their initial values in unEdObvebexUsek.vb.
    ''' _mQuery is Nothing until a query is built, and calling string methods on it before then throws.
    ''' </summary>
    Private _mQuery As String

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base form releases its window handle and child controls
        ' even if disposing the component container throws.
        Try
            ' components stays Nothing unless something was added to the container, so the
            ' check avoids a NullReferenceException. When disposing is False the call comes
            ' from the finalizer, and other managed objects must not be touched then.
            If disposing AndAlso components IsNot Nothing Then
                ' This releases only what was added to the components container. Controls
                ' placed on the form are disposed by MyBase.Dispose.
                components.Dispose()
            End If
        Finally
            ' This must run last and exactly once per Dispose call. Returning early from the
            ' Try would still reach it.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
