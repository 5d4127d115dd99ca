''' <summary>
''' Example of a calling program: builds NEGEmpresa.General from the first two arguments, calls the
''' public method named by the third with the rest as its arguments, and prints the rows it returns.
''' </summary>
Module Ejemplo
    Sub Main(ByVal args As String())
        Dim empresa As New NEGEmpresa.General(CInt(args(0)), CInt(args(1)))
        Dim dtResultado As DataTable = CallByName(empresa, args(2), CallType.Method, args.Skip(3).ToArray())
        If dtResultado Is Nothing Then Return
        Console.WriteLine(String.Join(vbTab, dtResultado.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
        For Each fila As DataRow In dtResultado.Rows
            Console.WriteLine(String.Join(vbTab, fila.ItemArray))
        Next
    End Sub
End Module
