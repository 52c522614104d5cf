' Stand-in for the maker's library MyAutoDataCollection, which can't be had: only what the controls use.
' A column x is held by the control whose ID is "ctl_" + x, letter case aside.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MyWebTools

Namespace MyAutoDataCollection

    Public Class CollectByAttributes

        Public Class SingleData

            ''' <summary> Adds one row collected from the controls of the container; a blank value is DBNull </summary>
            Public Shared Sub CollectData(ByVal parContainer As Control, ByVal parDT As DataTable)
                parDT.Rows.Add(NewCollectedRow(parContainer, parDT))
            End Sub

            ''' <summary> Puts each column's value into its control ("" for DBNull) </summary>
            Public Shared Sub SetDataToCtrl(ByVal parContainer As Control, ByVal parRow As DataRow)
                SetRowToCtrl(parContainer, parRow, "ctl_")
            End Sub

            Friend Shared Function NewCollectedRow(ByVal parContainer As Control, ByVal parDT As DataTable) As DataRow
                Dim objRow As DataRow = parDT.NewRow()
                For Each objCol As DataColumn In parDT.Columns
                    Dim objValue As Object = ObjCtrlTool.GetCtrlVal(parContainer, "ctl_" & objCol.ColumnName)
                    If objValue Is Nothing OrElse objValue.ToString() = "" Then
                        objRow(objCol) = DBNull.Value
                    Else
                        objRow(objCol) = objValue
                    End If
                Next
                Return objRow
            End Function

            Friend Shared Sub SetRowToCtrl(ByVal parContainer As Control, ByVal parRow As DataRow, ByVal parPrefix As String)
                For Each objCol As DataColumn In parRow.Table.Columns
                    ObjCtrlTool.SetCtrlVal(parContainer, parPrefix & objCol.ColumnName, If(IsDBNull(parRow(objCol)), "", parRow(objCol)))
                Next
            End Sub

        End Class

        Public Class MultipleData

            ''' <summary> Adds a row per grid data row, leaving out the rows whose check box parDelID is ticked </summary>
            Public Shared Sub CollectData(ByVal parGrid As GridView, ByVal parDT As DataTable, ByVal parDelID As String)
                For Each objGridRow As GridViewRow In parGrid.Rows
                    If Not True.Equals(ObjCtrlTool.GetCtrlVal(objGridRow, parDelID)) Then
                        parDT.Rows.Add(SingleData.NewCollectedRow(objGridRow, parDT))
                    End If
                Next
            End Sub

            ''' <summary> Fills each grid row's controls from the table's rows in the order the grid shows them </summary>
            Public Shared Sub SetDataToGridCtrl(ByVal parGrid As GridView, ByVal parDT As DataTable, ByVal parPrefix As String)
                For intRow As Integer = 0 To Math.Min(parGrid.Rows.Count, parDT.DefaultView.Count) - 1
                    SingleData.SetRowToCtrl(parGrid.Rows(intRow), parDT.DefaultView(intRow).Row, parPrefix)
                Next
            End Sub

        End Class

    End Class

End Namespace
