Imports sellaTia.TypeLib
Imports sellaTia.Common

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class sellaTiaObvebexUsek
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' These fields start at their language defaults until assigned. The Integers are 0, the
    ''' Booleans are False, and the Strings are Nothing rather than an empty string. Code that
    ''' reads _mSellaTiaID, _mQuery or _mSqlDataGrid before setting them sees Nothing, and
    ''' calling string methods on it throws.
    ''' </summary>
    Private _mRowIndex As Integer
    Private _mSellaTiaID As String
    Private _mIsFillingGrid As Boolean
    Private _mFirstVisibleColumnIndex As Integer
    Private _mIsQuery As Boolean
    Private _mQuery As String
    Private _mSqlDataGrid As String
    Private _mAcceleratedLoad As Boolean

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
