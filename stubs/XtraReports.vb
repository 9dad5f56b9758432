' A stand-in for DevExpress XtraReports, which no package registry here serves: only the members
' this project calls, and a plain text export of the filled report in place of the real renderer.
Imports System.Data
Imports System.IO

Public Class XRBinding
    Public PropertyName As String
    Public DataSource As Object
    Public DataMember As String
End Class

Public Class XRBindingCollection
    Inherits List(Of XRBinding)

    Public Overloads Sub Add(ByVal PropertyName As String, ByVal DataSource As Object, ByVal DataMember As String)
        Add(New XRBinding With {.PropertyName = PropertyName, .DataSource = DataSource, .DataMember = DataMember})
    End Sub
End Class

Public Class XRControl
    Public Text As String
    Public ReadOnly DataBindings As New XRBindingCollection
End Class

Public Class XRLabel
    Inherits XRControl
End Class

Public Class XRTableCell
    Inherits XRControl
End Class

Public Class XtraReport
    Public DataSource As Object
    Public DataMember As String
    Public ReadOnly Controls As New List(Of XRControl)

    ''' <summary>
    ''' Writes each unbound control's text on a line of its own, then one line for each row of
    ''' DataMember, holding the bound controls' values ("Table.Column" of their DataSet) in order.
    ''' </summary>
    Public Sub ExportToText(ByVal Path As String)
        Dim Lines As New List(Of String)
        Dim Bound As New List(Of XRBinding)
        For Each Control As XRControl In Controls
            If Control.DataBindings.Count = 0 Then Lines.Add(Control.Text) Else Bound.Add(Control.DataBindings(0))
        Next
        Lines.AddRange(Enumerable.Range(0, CType(DataSource, DataSet).Tables(DataMember).Rows.Count).Select(
            Function(Row) String.Join(" | ", Bound.Select(Function(B) Value(B, Row)))))
        File.WriteAllLines(Path, Lines)
    End Sub

    Private Shared Function Value(ByVal Binding As XRBinding, ByVal Row As Integer) As Object
        Dim Member() As String = Binding.DataMember.Split("."c)
        Return CType(Binding.DataSource, DataSet).Tables(Member(0)).Rows(Row)(Member(1))
    End Function
End Class
