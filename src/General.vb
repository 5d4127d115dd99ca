' Reads and updates one company's banks, addresses, contacts, logos and accounting rows through
' NEGFichas.General, with every call sent as SqlServer access. The constructor fixes a company id
' and a child row id, and each statement is built as text by concatenating these ids with any type
' id passed in. The Consulta functions return the DataTable from EjecutarSelect. The Update_Check
' procedures make the chosen child row the company's single default of its kind by first clearing
' existing defaults and then flagging that row. Exceptions are shown in a message box titled with
' the method name instead of reaching the caller.
Imports NEGFichas
Imports NEGGeneral
Public Class General
    ''' <summary>
    ''' Single query helper for the whole class; every SELECT and UPDATE below goes through its
    ''' EjecutarSelect or EjecutarSQL.
    ''' </summary>
    Dim NGSQL As New NEGFichas.General
    ''' <summary>
    ''' Reassigned by each Consulta function, so it holds only the result of the latest query.
    ''' </summary>
    Dim DtDatos As New DataTable
    ''' <summary>
    ''' Company id used as the IDEmpresa filter in every query and update except Consulta_TipoBanco
    ''' and Consulta_Empresa.
    ''' </summary>
    Dim idTablaPrincipalSelecionada As Integer
    ''' <summary>
    ''' Id of the bank, address, contact or logo row that the Update_Check procedures flag as
    ''' default; it is set only here, so flagging a different row needs a new instance.
    ''' </summary>
    Dim idTablaHijaSeleccionada As Integer
    ''' <summary>
    ''' Only stores the two ids; nothing touches the database until a method is called.
    ''' </summary>
    Sub New(ByVal pidTablaPrincipal As Integer, ByVal pidTablaHija As Integer)
        Try
            idTablaPrincipalSelecionada = pidTablaPrincipal
            idTablaHijaSeleccionada = pidTablaHija
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CONSTRUCTOR NEG", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Uses only the id argument, not the constructor ids, and returns just the Digitos column. If
    ''' an exception occurs, the message box is shown and the function ends without a Return, so the
    ''' caller gets Nothing; every Consulta function behaves this way.
    ''' </summary>
    Public Function Consulta_TipoBanco(ByVal id As Integer) As DataTable
        Try
            DtDatos = NGSQL.EjecutarSelect("SELECT TipBanco.Digitos FROM TipBanco WHERE TipBanco.idTipBanco=" & id, NEGGeneral.General.tipoAcceso.SqlServer)
            Return DtDatos
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Consulta_TipoBanco", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function
    Public Function Consulta_Bancos() As DataTable
        Try
            ' Returns all bank rows of the company, default or not.
            DtDatos = NGSQL.EjecutarSelect(" SELECT *  FROM EmpBanco  WHERE IDEmpresa = " & idTablaPrincipalSelecionada, NEGGeneral.General.tipoAcceso.SqlServer)
            Return DtDatos
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Consulta_Bancos", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function
    Public Function Consulta_Domicilios(ByVal idTipDomicilio As Integer) As DataTable
        Try
            ' Filters by both company and address type, so company 7 with type 2 yields only the
            ' type 2 addresses of company 7.
            DtDatos = NGSQL.EjecutarSelect(" SELECT * FROM EmpDireccion  WHERE (iDEmpresa = " & idTablaPrincipalSelecionada & ") AND        (idTipDomicilio = " & idTipDomicilio & " )", NEGGeneral.General.tipoAcceso.SqlServer)
            Return DtDatos
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Consulta_Domicilios", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function
    Public Function Consulta_Contactos(ByVal idTipContacto As Integer) As DataTable
        Try
            ' Same two-filter pattern as Consulta_Domicilios, with the contact type as the second
            ' condition.
            DtDatos = NGSQL.EjecutarSelect(" SELECT *  FROM EmpContacto  WHERE (iDEmpresa = " & idTablaPrincipalSelecionada & ") AND        (idTipContacto = " & idTipContacto & " )", NEGGeneral.General.tipoAcceso.SqlServer)
            Return DtDatos
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Consulta_Contactos", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function
    Public Function Consulta_Logos() As DataTable
        Try
            ' Returns all logo rows of the company, whatever their default flag.
            DtDatos = NGSQL.EjecutarSelect(" SELECT *  FROM EmpLogo  WHERE IDEmpresa = " & idTablaPrincipalSelecionada, NEGGeneral.General.tipoAcceso.SqlServer)
            Return DtDatos
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Consulta_Logos", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function
    Public Function Consulta_Contabilidad() As DataTable
        Try
            ' One company filter only, like Consulta_Bancos.
            DtDatos = NGSQL.EjecutarSelect(" SELECT *  FROM EmpContabilidad  WHERE IDEmpresa = " & idTablaPrincipalSelecionada, NEGGeneral.General.tipoAcceso.SqlServer)
            Return DtDatos
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Consulta_Contabilidad", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function
    Public Function Consulta_Empresa() As DataTable
        Try
            ' The only unfiltered query: it returns every company regardless of the constructor
            ' ids.
            DtDatos = NGSQL.EjecutarSelect(" SELECT *  FROM Empresa ", NEGGeneral.General.tipoAcceso.SqlServer)
            Return DtDatos
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Consulta_Empresa", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function
    ''' <summary>
    ''' Passing False executes no statement, so the current default stays as it is.
    ''' </summary>
    Public Sub Update_CheckBanco(ByVal predeterminado As Boolean)
        Try
            If predeterminado = True Then 'Si se esta asignando a True la predeterminada
                Dim dtUpdate As New DataTable
                Dim idEmpBanco As Integer
                ' Reads every bank currently flagged as default for the company, since more than
                ' one row may carry the flag.
                dtUpdate = NGSQL.EjecutarSelect("SELECT * FROM EMPBANCO WHERE    (PREDETERMINADO=1) AND    (IDEMPRESA=" & idTablaPrincipalSelecionada & ")", NEGGeneral.General.tipoAcceso.SqlServer)
                If dtUpdate.Rows.Count > 0 Then 'Se busca si hay alguna predeterminada y se protege su actualizacion
                    ' Clears the flags one row at a time by primary key. For example, if company 7
                    ' has banks 3 and 5 flagged and the chosen bank is 9, rows 3 and 5 get 0 and
                    ' then row 9 gets 1.
                    For x = 0 To dtUpdate.Rows.Count - 1
                        idEmpBanco = dtUpdate.Rows(x).Item("IDEMPBANCO")
                        NGSQL.EjecutarSQL("UPDATE EmpBanco SET predeterminado=0 WHERE    (idempbanco=" & idEmpBanco & ")", NEGGeneral.General.tipoAcceso.SqlServer)
                    Next
                    ' Runs after the clearing loop, so the chosen row ends up flagged even if it
                    ' was among the rows just cleared. Because it also filters by company, a
                    ' chosen id that belongs to another company matches no row and leaves this
                    ' company with no default.
                    NGSQL.EjecutarSQL("UPDATE EmpBanco SET Predeterminado=1 WHERE        (idEmpresa =" & idTablaPrincipalSelecionada & " ) AND        (idEmpBanco = " & idTablaHijaSeleccionada & ")", NEGGeneral.General.tipoAcceso.SqlServer)
                Else
                    ' With no current default there is nothing to clear, so only the chosen row is
                    ' set.
                    NGSQL.EjecutarSQL("UPDATE EmpBanco SET Predeterminado=1 WHERE        (idEmpresa =" & idTablaPrincipalSelecionada & " ) AND        (idEmpBanco = " & idTablaHijaSeleccionada & ")", NEGGeneral.General.tipoAcceso.SqlServer)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Update_CheckBanco", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    ''' <summary>
    ''' Same clear-then-set routine as Update_CheckBanco, except that defaults are kept per address
    ''' type: one default address for each combination of company and idTipDomicilio.
    ''' </summary>
    Public Sub Update_CheckDomicilio(ByVal predeterminado As Boolean, ByVal idTipDomicilio As Integer)
        Try
            If predeterminado = True Then 'Si se esta asignando a True la predeterminada
                Dim dtUpdate As New DataTable
                Dim idEmpDireccion As Integer
                ' Only defaults of the same address type are read, so defaults of other types keep
                ' their flag.
                dtUpdate = NGSQL.EjecutarSelect("SELECT * FROM EmpDireccion WHERE    (PREDETERMINADO=1) AND    (IDEMPRESA=" & idTablaPrincipalSelecionada & ") AND    (idTipDomicilio= " & idTipDomicilio & ")", NEGGeneral.General.tipoAcceso.SqlServer)
                If dtUpdate.Rows.Count > 0 Then 'Se busca si hay alguna predeterminada y se protege su actualizacion
                    For x = 0 To dtUpdate.Rows.Count - 1
                        idEmpDireccion = dtUpdate.Rows(x).Item("idEmpDireccion")
                        NGSQL.EjecutarSQL("UPDATE EmpDireccion SET predeterminado=0 WHERE    (idempdireccion= " & idEmpDireccion & ") AND    (idTipDomicilio= " & idTipDomicilio & ")", NEGGeneral.General.tipoAcceso.SqlServer)
                    Next
                    ' The chosen id must match both the company and the passed type; if that row
                    ' has another type, the clears above have already run and no row gets the
                    ' flag.
                    NGSQL.EjecutarSQL("UPDATE EmpDireccion SET Predeterminado=1 WHERE        (idEmpresa =" & idTablaPrincipalSelecionada & " ) AND        (idEmpDireccion = " & idTablaHijaSeleccionada & ") AND        (idTipDomicilio = " & idTipDomicilio & ")", NEGGeneral.General.tipoAcceso.SqlServer)
                Else
                    NGSQL.EjecutarSQL("UPDATE EmpDireccion SET Predeterminado=1 WHERE        (idEmpresa =" & idTablaPrincipalSelecionada & " ) AND        (idEmpDireccion = " & idTablaHijaSeleccionada & ") AND        (idTipDomicilio = " & idTipDomicilio & ")", NEGGeneral.General.tipoAcceso.SqlServer)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Update_CheckDomicilio", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    ''' <summary>
    ''' Contact version of the routine, keeping one default per company and idTipContacto.
    ''' </summary>
    Public Sub Update_CheckContacto(ByVal predeterminado As Boolean, ByVal idTipContacto As Integer)
        Try
            If predeterminado = True Then 'Si se esta asignando a True la predeterminada
                Dim dtUpdate As New DataTable
                Dim idEmpContacto As Integer
                dtUpdate = NGSQL.EjecutarSelect("SELECT * FROM EmpContacto WHERE    (PREDETERMINADO=1) AND    (IDEMPRESA=" & idTablaPrincipalSelecionada & ") AND    (idTipContacto= " & idTipContacto & ")", NEGGeneral.General.tipoAcceso.SqlServer)
                If dtUpdate.Rows.Count > 0 Then 'Se busca si hay alguna predeterminada y se protege su actualizacion
                    For x = 0 To dtUpdate.Rows.Count - 1
                        idEmpContacto = dtUpdate.Rows(x).Item("idEmpContacto")
                        ' Each statement is a separate call, so if any of them throws, the catch
                        ' skips the rest; clears already made remain, and the chosen row may stay
                        ' unflagged.
                        NGSQL.EjecutarSQL("UPDATE EmpContacto SET predeterminado=0 WHERE    (idempContacto= " & idEmpContacto & ") AND    (idTipContacto= " & idTipContacto & ")", NEGGeneral.General.tipoAcceso.SqlServer)
                    Next
                    NGSQL.EjecutarSQL("UPDATE EmpContacto SET Predeterminado=1 WHERE        (idEmpresa =" & idTablaPrincipalSelecionada & " ) AND        (idEmpContacto = " & idTablaHijaSeleccionada & ") AND        (idTipContacto = " & idTipContacto & ")", NEGGeneral.General.tipoAcceso.SqlServer)
                Else
                    NGSQL.EjecutarSQL("UPDATE EmpContacto SET Predeterminado=1 WHERE        (idEmpresa =" & idTablaPrincipalSelecionada & " ) AND        (idEmpContacto = " & idTablaHijaSeleccionada & ") AND        (idTipContacto = " & idTipContacto & ")", NEGGeneral.General.tipoAcceso.SqlServer)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Update_CheckContacto", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    ''' <summary>
    ''' Logo version; like banks, it keeps one default per company with no type filter.
    ''' </summary>
    Public Sub Update_CheckLogo(ByVal predeterminado As Boolean)
        Try
            If predeterminado = True Then 'Si se esta asignando a True la predeterminada
                Dim dtUpdate As New DataTable
                Dim idEmpLogo As Integer

                ' Same lookup as in Update_CheckBanco, run against EmpLogo.
                dtUpdate = NGSQL.EjecutarSelect("SELECT * FROM EmpLogo WHERE    (PREDETERMINADO=1) AND    (IDEMPRESA=" & idTablaPrincipalSelecionada & ")", NEGGeneral.General.tipoAcceso.SqlServer)
                If dtUpdate.Rows.Count > 0 Then 'Se busca si hay alguna predeterminada y se protege su actualizacion
                    For x = 0 To dtUpdate.Rows.Count - 1
                        idEmpLogo = dtUpdate.Rows(x).Item("idEmpLogo")
                        NGSQL.EjecutarSQL("UPDATE EmpLogo SET predeterminado=0 WHERE    (idempLogo=" & idEmpLogo & ")", NEGGeneral.General.tipoAcceso.SqlServer)
                    Next
                    ' Placed after the loop for the same reason as in Update_CheckBanco, so a logo
                    ' that was already the default is flagged again after being cleared.
                    NGSQL.EjecutarSQL("UPDATE EmpLogo SET Predeterminado=1 WHERE        (idEmpresa =" & idTablaPrincipalSelecionada & " ) AND        (idEmpLogo = " & idTablaHijaSeleccionada & ")", NEGGeneral.General.tipoAcceso.SqlServer)
                Else
                    NGSQL.EjecutarSQL("UPDATE EmpLogo SET Predeterminado=1 WHERE        (idEmpresa =" & idTablaPrincipalSelecionada & " ) AND        (idEmpLogo= " & idTablaHijaSeleccionada & ")", NEGGeneral.General.tipoAcceso.SqlServer)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Update_CheckLogo", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
End Class
