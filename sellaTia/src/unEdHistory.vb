' Keeps an undo/redo history of edits to features held in objTables: enable/disable toggles,
' geometry, style and attribute changes. Callers record each edit through an AddHistoryRecord
' overload. The overload appends a record and puts its number in an order list, first dropping any
' undone entries. Undo and Redo move a position through that order list and call ReSetHistoryData.
' That method reapplies the record's original or new values to the feature, then redraws and
' refreshes the undo/redo menu through the open unEdMDIForm. The public IsReSetingHistory flag is
' raised only for the span of each replay.
Imports System.Data.SQLite
Imports sellaTia.TypeLib
Imports Microsoft.VisualBasic.ControlChars

Module unEdHistory
    ''' <summary>
    ''' Every record added since the last Clear, in the order added. Only Clear removes records, so
    ''' entries in lstHistoryOrder can refer to them by a stable 1-based number.
    ''' </summary>
    Private objListOfHistory As New List(Of unEdHistoryRecord)
    ''' <summary>
    ''' Index in lstHistoryOrder of the most recently applied entry, and -1 when nothing is applied.
    ''' Undo lowers it after replaying, while Redo raises it before replaying.
    ''' </summary>
    Private position As Integer = -1
    ''' <summary>
    ''' Record numbers in edit order, negated while that record is undone. Entries after position
    ''' form the redo stack. Example: three records added and two undone give [1,-2,-3] with
    ''' position 0.
    ''' </summary>
    Private lstHistoryOrder As New List(Of Integer)
    'The attrib below is a flag that is used by a few places in the project to pick up if the Redo/Undo take place.
    Public IsReSetingHistory As Boolean = False

    ''' <summary>
    ''' One recorded edit: the feature's table and id, the kind of operation, and the before and
    ''' after values for that kind. Fields that belong to other kinds stay unset.
    ''' </summary>
    Private Class unEdHistoryRecord
        Private m_ID As Integer
        Private m_FeatureTable As String
        Private m_FeatureUnEdID As String
        Private m_Operation As enumHistoryOperation
        Private m_AttributeName As String
        Private m_OrigAttributeValue As Object
        Private m_NewAttributeValue As Object
        Private m_OrigGraphicObject As IGraphicObject
        Private m_NewGraphicObject As IGraphicObject
        Private m_OrigGraphicObjectStyle As IGraphicObjectStyle
        Private m_NewGraphicObjectStyle As IGraphicObjectStyle
        ''' <summary>
        ''' Toggled on every replay. IsNew means the feature shows the new values, so the next
        ''' replay applies the original ones. IsOriginal means the reverse.
        ''' </summary>
        Private m_RecordState As enumHistoryRecordState

        ''' <summary>
        ''' Starts as DeleteInsert and IsNew, because the edit has just been made. Each
        ''' AddHistoryRecord overload overwrites Operation right after construction.
        ''' </summary>
        Public Sub New(ByVal Feature_Table As String, ByVal Feature_UnEdID As String)
            m_FeatureTable = Feature_Table
            m_FeatureUnEdID = Feature_UnEdID
            m_Operation = enumHistoryOperation.DeleteInsert
            m_AttributeName = ""
            m_OrigAttributeValue = Nothing
            m_OrigGraphicObject = Nothing
            m_OrigGraphicObjectStyle = Nothing
            m_RecordState = enumHistoryRecordState.IsNew
        End Sub

        Public Property ID() As Integer
            Get
                Return m_ID
            End Get
            Set(ByVal value As Integer)
                m_ID = value
            End Set
        End Property

        Public Property FeatureTable() As String
            Get
                Return m_FeatureTable
            End Get
            Set(ByVal value As String)
                m_FeatureTable = value
            End Set
        End Property

        Public Property FeatureUnEdID() As String
            Get
                Return m_FeatureUnEdID
            End Get
            Set(ByVal value As String)
                m_FeatureUnEdID = value
            End Set
        End Property

        Public Property Operation() As enumHistoryOperation
            Get
                Return m_Operation
            End Get
            Set(ByVal value As enumHistoryOperation)
                m_Operation = value
            End Set
        End Property

        Public Property RecordState() As enumHistoryRecordState
            Get
                Return m_RecordState
            End Get
            Set(ByVal value As enumHistoryRecordState)
                m_RecordState = value
            End Set
        End Property

        Public Property AttributeName() As String
            Get
                Return m_AttributeName
            End Get
            Set(ByVal value As String)
                m_AttributeName = value
            End Set
        End Property

        Public Property OrigAttributeValue() As Object
            Get
                Return m_OrigAttributeValue
            End Get
            Set(ByVal value As Object)
                m_OrigAttributeValue = value
            End Set
        End Property

        Public Property NewAttributeValue() As Object
            Get
                Return m_NewAttributeValue
            End Get
            Set(ByVal value As Object)
                m_NewAttributeValue = value
            End Set
        End Property

        Public Property OrigGraphicObject() As IGraphicObject
            Get
                Return m_OrigGraphicObject
            End Get
            Set(ByVal value As IGraphicObject)
                m_OrigGraphicObject = value
            End Set
        End Property

        Public Property NewGraphicObject() As IGraphicObject
            Get
                Return m_NewGraphicObject
            End Get
            Set(ByVal value As IGraphicObject)
                m_NewGraphicObject = value
            End Set
        End Property

        Public Property OrigGraphicObjectStyle() As IGraphicObjectStyle
            Get
                Return m_OrigGraphicObjectStyle
            End Get
            Set(ByVal value As IGraphicObjectStyle)
                m_OrigGraphicObjectStyle = value
            End Set
        End Property

        Public Property NewGraphicObjectStyle() As IGraphicObjectStyle
            Get
                Return m_NewGraphicObjectStyle
            End Get
            Set(ByVal value As IGraphicObjectStyle)
                m_NewGraphicObjectStyle = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Picks the branch ReSetHistoryData takes and the record fields it reads.
    ''' </summary>
    Private Enum enumHistoryOperation
        DeleteInsert = -1
        GeometryChange = 0
        GraphicStyleChange = 1
        AttributeChange = 2
    End Enum

    Private Enum enumHistoryRecordState
        IsNew = 0
        IsOriginal = 1
    End Enum

    ''' <summary>
    ''' This clears the stored records and their order, so nothing is left to undo or redo.
    ''' </summary>
    Public Sub Clear()
        'Only clear AFTER editor layer been cleared.
        objListOfHistory.Clear()
        lstHistoryOrder.Clear()
        position = -1
    End Sub

#Region " Add History Record "
    ''' <summary>
    ''' A delete or insert stores no values, because replay only flips the feature's enabled state.
    ''' </summary>
    Public Sub AddHistoryRecord(ByVal FeatureTable As String, ByVal Feature_UnEdID As String)
        Dim HistoryRecord As unEdHistoryRecord
        HistoryRecord = Inner_AddHistoryRecord(FeatureTable, Feature_UnEdID)
        HistoryRecord.Operation = enumHistoryOperation.DeleteInsert
    End Sub

    ''' <summary>
    ''' The record gets fresh clsGraphicObject instances of the same Type, filled by Copy, instead
    ''' of keeping the caller's references.
    ''' </summary>
    Public Sub AddHistoryRecord(ByVal FeatureTable As String, ByVal Feature_UnEdID As String, ByVal OrigGraphicObject As IGraphicObject, ByVal NewGraphicObject As IGraphicObject)
        Dim HistoryRecord As unEdHistoryRecord
        HistoryRecord = Inner_AddHistoryRecord(FeatureTable, Feature_UnEdID)
        HistoryRecord.Operation = enumHistoryOperation.GeometryChange
        HistoryRecord.OrigGraphicObject = New clsGraphicObject(OrigGraphicObject.Type)
        HistoryRecord.OrigGraphicObject.Copy(OrigGraphicObject)
        HistoryRecord.NewGraphicObject = New clsGraphicObject(NewGraphicObject.Type)
        HistoryRecord.NewGraphicObject.Copy(NewGraphicObject)
    End Sub

    ''' <summary>
    ''' Chosen over the geometry overload by parameter type. The styles follow the same pattern,
    ''' with instances made for each style's FeatureType.
    ''' </summary>
    Public Sub AddHistoryRecord(ByVal FeatureTable As String, ByVal Feature_UnEdID As String, ByVal OrigGraphicObjectStyle As IGraphicObjectStyle, ByVal NewGraphicObjectStyle As IGraphicObjectStyle)
        Dim HistoryRecord As unEdHistoryRecord
        HistoryRecord = Inner_AddHistoryRecord(FeatureTable, Feature_UnEdID)
        HistoryRecord.Operation = enumHistoryOperation.GraphicStyleChange
        HistoryRecord.OrigGraphicObjectStyle = unEdGraphicObject.CreateNewGraphicObjectStyle(OrigGraphicObjectStyle.FeatureType)
        HistoryRecord.OrigGraphicObjectStyle.Copy(OrigGraphicObjectStyle)
        HistoryRecord.NewGraphicObjectStyle = unEdGraphicObject.CreateNewGraphicObjectStyle(NewGraphicObjectStyle.FeatureType)
        HistoryRecord.NewGraphicObjectStyle.Copy(NewGraphicObjectStyle)
    End Sub

    ''' <summary>
    ''' The values are stored as passed. AttributeName later decides how replay writes them back.
    ''' </summary>
    Public Sub AddHistoryRecord(ByVal FeatureTable As String, ByVal Feature_UnEdID As String, ByVal AttributeName As String, ByVal OrigAttributeValue As Object, ByVal NewAttributeValue As Object)
        Dim HistoryRecord As unEdHistoryRecord
        HistoryRecord = Inner_AddHistoryRecord(FeatureTable, Feature_UnEdID)
        HistoryRecord.Operation = enumHistoryOperation.AttributeChange
        HistoryRecord.AttributeName = AttributeName
        HistoryRecord.OrigAttributeValue = OrigAttributeValue
        HistoryRecord.NewAttributeValue = NewAttributeValue
    End Sub
#End Region

#Region " Raw Add History Record "
    ''' <summary>
    ''' Shared by all overloads. It creates the record, updates the order list and refreshes the
    ''' menu before the caller sets Operation and the values.
    ''' </summary>
    Private Function Inner_AddHistoryRecord(ByVal FeatureTable As String, ByVal Feature_UnEdID As String) As unEdHistoryRecord
        Dim objHR As New unEdHistoryRecord(FeatureTable, Feature_UnEdID)
        objListOfHistory.Add(objHR)
        ' Order entries are 1-based record numbers, taken as the count after the add. Example: the
        ' third record added is stored as 3 and read back as index 2.
        ' A new record drops the undone entries after position, which can no longer be redone.
        lstHistoryOrder.RemoveRange(position + 1, lstHistoryOrder.Count - position - 1)
        ' Records dropped from the order list stay in objListOfHistory, so numbering continues
        ' past them. Example: [1,-2,-3] with position 0 becomes [1] after the RemoveRange, then
        ' [1,4] with position 1.
        lstHistoryOrder.Add(objListOfHistory.Count)
        position = lstHistoryOrder.Count - 1

        ' The main form is looked up by name among the open forms, so it must be open whenever a
        ' record is added. This keeps its undo/redo menu in step with the new position.
        DirectCast(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm).RefreshUndoRedoMenuTool()
        Return objHR
    End Function
#End Region

#Region " Undo "
    Public Sub Undo()
        If unEdHistory.CanUndo Then
            ' The entry at position is negated in place. Example: order [1,2] with position 1
            ' becomes [1,-2] and record 2 is reverted, then position drops to 0.
            lstHistoryOrder.Item(position) = -1 * (lstHistoryOrder.Item(position))
            Call ReSetHistoryData(True)
            position -= 1
        End If
    End Sub

    Public Function CanUndo() As Boolean
        CanUndo = False
        ' Example: after Clear, position is -1 and this gives False. With [1,2] and position 1 it
        ' gives True.
        If objListOfHistory.Count > 0 AndAlso position > -1 Then
            CanUndo = True
        End If
    End Function
#End Region

#Region " Redo "
    Public Sub Redo()
        If unEdHistory.CanRedo Then
            ' Position is raised first so the replay reads the next entry, and afterwards the
            ' entry's sign is restored. Example: [1,-2] with position 0 moves to position 1,
            ' record 2 reapplies its new values, and the order becomes [1,2].
            position += 1
            ReSetHistoryData(False)
            lstHistoryOrder.Item(position) = -1 * (lstHistoryOrder.Item(position))
        End If
    End Sub

    Public Function CanRedo() As Boolean
        CanRedo = False
        ' True while undone entries remain after position. Example: [1,-2,-3] with position 0
        ' gives True, since 0 is less than 2.
        If objListOfHistory.Count > 0 AndAlso position < lstHistoryOrder.Count - 1 Then
            CanRedo = True
        End If
    End Function
#End Region

#Region " Inner Re Set History Data "
    ''' <summary>
    ''' Replays the record at position. Which side, original or new, it applies follows the record's
    ''' RecordState toggle. Callers change position around it, as Undo and Redo show.
    ''' </summary>
    Private Sub ReSetHistoryData(Optional ByVal IsUndo As Boolean = True)
        Try
            ' Raised before any feature is touched. The Finally block lowers it again even when
            ' the replay fails.
            IsReSetingHistory = True

            Dim iRecordNumber As Integer
            ' Example: order [1,-2] with position 1 gives Abs(-2)-1 = 1, the second record in
            ' objListOfHistory.
            iRecordNumber = Math.Abs(lstHistoryOrder.Item(position)) - 1
            Dim IsOriginal As Boolean = True
            With objListOfHistory.Item(iRecordNumber)
                ' The state flip decides the direction. A record just added or just redone flips
                ' to IsOriginal and gets its old values back. An undone record flips to IsNew and
                ' gets its new values.
                Select Case objListOfHistory.Item(iRecordNumber).RecordState
                    Case enumHistoryRecordState.IsNew
                        objListOfHistory.Item(iRecordNumber).RecordState = enumHistoryRecordState.IsOriginal
                        IsOriginal = True
                    Case enumHistoryRecordState.IsOriginal
                        objListOfHistory.Item(iRecordNumber).RecordState = enumHistoryRecordState.IsNew
                        IsOriginal = False
                End Select

                Select Case .Operation
                    ' Delete and insert run the same action in both directions: the enabled state
                    ' is inverted. For Symbol tables the ENABLED column of the first row whose
                    ' OBJECTID matches is flipped. Other tables go through the Feature object.
                    Case enumHistoryOperation.DeleteInsert
                        If objTables(.FeatureTable).FeatureType = enumFeatureType.Symbol Then
                            Dim objDR As DataRow()
                            ' The feature id goes unquoted into the DataTable filter expression.
                            ' Only the first matching row is used.
                            objDR = objTables(.FeatureTable).DataTable.Select(String.Format("OBJECTID={0}", .FeatureUnEdID))
                            objDR(0).Item("ENABLED") = Not CBool(objDR(0).Item("ENABLED"))
                        Else
                            objTables(.FeatureTable).Feature(.FeatureUnEdID).Enabled = Not (objTables(.FeatureTable).Feature(.FeatureUnEdID).Enabled)
                        End If


                    Case enumHistoryOperation.GeometryChange
                        If IsOriginal Then
                            ' The saved shape is copied into the feature's existing graphic object
                            ' rather than replacing that object.
                            objTables(.FeatureTable).Feature(.FeatureUnEdID).GraphicObject.Copy(.OrigGraphicObject)
                        Else
                            objTables(.FeatureTable).Feature(.FeatureUnEdID).GraphicObject.Copy(.NewGraphicObject)
                        End If
                        ' Set again, so that the feature's row takes the copied shape.
                        objTables(.FeatureTable).Feature(.FeatureUnEdID).GraphicObject = objTables(.FeatureTable).Feature(.FeatureUnEdID).GraphicObject

                    Case enumHistoryOperation.GraphicStyleChange
                        If IsOriginal Then
                            objTables(.FeatureTable).Feature(.FeatureUnEdID).Style.Copy(.OrigGraphicObjectStyle)
                        Else
                            objTables(.FeatureTable).Feature(.FeatureUnEdID).Style.Copy(.NewGraphicObjectStyle)
                        End If
                        ' As with geometry, the style is reassigned to itself so the Style
                        ' property setter sees the copied values.
                        objTables(.FeatureTable).Feature(.FeatureUnEdID).Style = objTables(.FeatureTable).Feature(.FeatureUnEdID).Style

                    Case enumHistoryOperation.AttributeChange
                        ' Symbol tables have no Feature objects in this path. The value is written
                        ' straight to the named column of the row whose OBJECTID matches.
                        If objTables(.FeatureTable).FeatureType = enumFeatureType.Symbol Then
                            Dim objDR As DataRow()
                            objDR = objTables(.FeatureTable).DataTable.Select(String.Format("OBJECTID={0}", .FeatureUnEdID))
                            If IsOriginal Then
                                objDR(0).Item(.AttributeName) = .OrigAttributeValue
                            Else
                                objDR(0).Item(.AttributeName) = .NewAttributeValue
                            End If
                        Else
                            ' Known attribute names go through typed Feature or connection
                            ' properties with a conversion. Any other name is written to that
                            ' column of the feature's DataRow.
                            Select Case .AttributeName
                                Case "SUB_TYPE"
                                    If IsOriginal Then
                                        objTables(.FeatureTable).Feature(.FeatureUnEdID).SubType = CInt(.OrigAttributeValue)
                                    Else
                                        objTables(.FeatureTable).Feature(.FeatureUnEdID).SubType = CInt(.NewAttributeValue)
                                    End If

                                Case "ENABLED"
                                    If IsOriginal Then
                                        objTables(.FeatureTable).Feature(.FeatureUnEdID).Enabled = CBool(.OrigAttributeValue)
                                    Else
                                        objTables(.FeatureTable).Feature(.FeatureUnEdID).Enabled = CBool(.NewAttributeValue)
                                    End If

                                Case "FROM_FEATURE"
                                    If IsOriginal Then
                                        ' Connection table names and ids are stored back as
                                        ' strings through ToString.
                                        objTables(.FeatureTable).Feature(.FeatureUnEdID).FromConnection.FeatureTable = .OrigAttributeValue.ToString
                                    Else
                                        objTables(.FeatureTable).Feature(.FeatureUnEdID).FromConnection.FeatureTable = .NewAttributeValue.ToString
                                    End If

                                Case "FROM_FEATURE_ID"
                                    If IsOriginal Then
                                        objTables(.FeatureTable).Feature(.FeatureUnEdID).FromConnection.FeatureID = .OrigAttributeValue.ToString
                                    Else
                                        objTables(.FeatureTable).Feature(.FeatureUnEdID).FromConnection.FeatureID = .NewAttributeValue.ToString
                                    End If

                                Case "TO_FEATURE"
                                    If IsOriginal Then
                                        objTables(.FeatureTable).Feature(.FeatureUnEdID).ToConnection.FeatureTable = .OrigAttributeValue.ToString
                                    Else
                                        objTables(.FeatureTable).Feature(.FeatureUnEdID).ToConnection.FeatureTable = .NewAttributeValue.ToString
                                    End If

                                Case "TO_FEATURE_ID"
                                    If IsOriginal Then
                                        objTables(.FeatureTable).Feature(.FeatureUnEdID).ToConnection.FeatureID = .OrigAttributeValue.ToString
                                    Else
                                        objTables(.FeatureTable).Feature(.FeatureUnEdID).ToConnection.FeatureID = .NewAttributeValue.ToString
                                    End If

                                Case "TO_FEATURE_ADDRESS"
                                    If IsOriginal Then
                                        ' The address is converted to Single to suit the
                                        ' FeatureAddress property.
                                        objTables(.FeatureTable).Feature(.FeatureUnEdID).ToConnection.FeatureAddress = CSng(.OrigAttributeValue)
                                    Else
                                        objTables(.FeatureTable).Feature(.FeatureUnEdID).ToConnection.FeatureAddress = CSng(.NewAttributeValue)
                                    End If


                                ' Unlisted attributes skip any conversion and are written as
                                ' stored.
                                Case Else
                                    If IsOriginal Then
                                        objTables(.FeatureTable).Feature(.FeatureUnEdID).DataRow.Item(.AttributeName) = .OrigAttributeValue
                                    Else
                                        objTables(.FeatureTable).Feature(.FeatureUnEdID).DataRow.Item(.AttributeName) = .NewAttributeValue
                                    End If
                            End Select

                        End If
                End Select
            End With
            ' Redraws once after the values are applied. It then refreshes the menu, because
            ' CanUndo and CanRedo may have changed.
            Dim frmMDI As unEdMDIForm = DirectCast(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm)
            frmMDI.PublicRedrawAll(0, Nothing)

            frmMDI.RefreshUndoRedoMenuTool()

        Catch Ex As Exception
            ' Any failure, such as a missing row, an unconvertible value or a missing form, is
            ' logged and not rethrown. Undo and Redo therefore still move position afterwards.
            GlobalWriteError("unEdHistory:ReSetHistoryData", Ex, "", "unEd")
        Finally
            IsReSetingHistory = False
        End Try
    End Sub
#End Region

End Module
