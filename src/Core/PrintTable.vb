Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>A table definition of a print template: its styles and its columns in order.</summary>
    Public Class PrintTable
        Public Name As String = ""
        Public TableStyle As String = ""
        Public HeaderRowStyle As String = ""
        Public HeaderDefaultCellStyle As String = ""
        Public ItemRowStyle As String = ""
        Public ItemDefaultCellStyle As String = ""
        Public Fields As New List(Of PrintTableField)
    End Class

    ''' <summary>A column of a print table; Id is the value the print selects the cell by.</summary>
    Public Class PrintTableField
        Public Id As String = ""
        Public Title As String = ""
        Public Visible As Boolean = True
        Public HeaderStyle As String = ""
        Public ItemStyle As String = ""
    End Class

    ''' <summary>The table definitions read from a template by GenFunction.GetPrintTable.</summary>
    Public Class PrintTableList
        Inherits List(Of PrintTable)

        Public Function GetPrintTable(ByVal Name As String) As PrintTable
            Return Find(Function(t) t.Name = Name)
        End Function
    End Class
End Namespace
