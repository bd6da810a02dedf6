Option Strict Off
Option Explicit On

'マスタクラス共通（接続と共通クラス）
Public Class ClsMaster
    ''' <summary>
    ''' Must hold an open connection before any lookup runs; nothing in these classes opens it.
    ''' </summary>
    Public mcnnMate As OracleConnection
    ''' <summary>
    ''' The Catch blocks log through this object, so it must be assigned before any lookup can fail.
    ''' </summary>
    Public mobjcommDB As ClsCommDB

    'コードの名称（マスタ名 table の KAISYA, CD → NAME）
    Protected Function fnc名称_get(ByVal strTable As String, ByVal intCd As Integer) As String
        ' The table name is concatenated into the SQL while the company code and CD are bound as
        ' parameters; the company is always the global gintIni会社, and the result is "" for no row,
        ' a null NAME or any logged error.
        Dim strSQL As String = "SELECT NAME FROM " & strTable & " WHERE KAISYA = :KAISYA AND CD = :CD"
        Try
            Using cmd As New OracleCommand(strSQL, mcnnMate)
                cmd.Parameters.Add(New OracleParameter("KAISYA", gintIni会社))
                cmd.Parameters.Add(New OracleParameter("CD", intCd))
                Dim objName As Object = cmd.ExecuteScalar()
                If objName Is Nothing OrElse IsDBNull(objName) Then Return ""
                ' With Option Strict Off the Object result is converted to String on return.
                Return objName
            End Using
        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(gstrPGMID, strSQL, ex)
            Return ""
        End Try
    End Function
End Class

'店舗クラス
Public Class ClsTENPO
    Inherits ClsMaster
    ''' <summary>
    ''' Adds a one-argument form with the table fixed to TENPO; the protected two-argument form
    ''' stays reachable only from derived classes.
    ''' </summary>
    Public Overloads Function fnc名称_get(ByVal intCd As Integer) As String
        Return fnc名称_get("TENPO", intCd)
    End Function
End Class

'大分類クラス
Public Class ClsDBNRI
    Inherits ClsMaster
    ''' <summary>
    ''' Same pattern as ClsTENPO, with the table fixed to DBNRI.
    ''' </summary>
    Public Overloads Function fnc名称_get(ByVal intCd As Integer) As String
        Return fnc名称_get("DBNRI", intCd)
    End Function
End Class

''' <summary>
''' This class and the ones after it add no members; they only carry the inherited connection,
''' common-class reference and protected name lookup.
''' </summary>
Public Class ClsBUNRI
    Inherits ClsMaster
End Class

Public Class ClsBUMON
    Inherits ClsMaster
End Class

Public Class ClsTANTO
    Inherits ClsMaster
End Class

Public Class ClsSIIRE
    Inherits ClsMaster
End Class

Public Class ClsMAKER
    Inherits ClsMaster
End Class

Public Class ClsSYOHN
    Inherits ClsMaster
End Class

Public Class ClsKMF
    Inherits ClsMaster
End Class

Public Class ClsCLASS
    Inherits ClsMaster
End Class

Public Class ClsREGMF
    Inherits ClsMaster
End Class

''' <summary>
''' Unlike the classes around it, this one does not derive from ClsMaster, so it has only a
''' connection field and no lookup or error logging.
''' </summary>
Public Class ClsMs_Get
    Public mcnnMate As OracleConnection
End Class

'その他名クラス
Public Class ClsSNAME
    Inherits ClsMaster

    ''' <summary>
    ''' Serves as both parameter and result: the caller fills KAISYA, MAIN and SUB in element 0, and
    ''' fncその他名_get fills NAME and VALUE1.
    ''' </summary>
    Public Structure udtSNAME
        Dim mintKAISYA As Integer
        Dim mintMAIN As Integer
        Dim mlngSUB As Long
        Dim mstrNAME As String
        Dim mdecVALUE1 As Decimal
    End Structure
    ''' <summary>
    ''' A single-element array; only index 0 is read or written.
    ''' </summary>
    Public mudtSNAME(0) As udtSNAME

    '（KAISYA, MAIN, SUB）で読み、名称と値１を設定する
    Public Function fncその他名_get() As Boolean
        Dim strSQL As String = "SELECT NAME, VALUE1 FROM SNAME WHERE KAISYA = :KAISYA AND MAIN = :MAIN AND SUB = :SUB"
        Try
            Using cmd As New OracleCommand(strSQL, mcnnMate)
                cmd.Parameters.Add(New OracleParameter("KAISYA", mudtSNAME(0).mintKAISYA))
                cmd.Parameters.Add(New OracleParameter("MAIN", mudtSNAME(0).mintMAIN))
                ' CInt narrows SUB to Integer; a value outside the Int32 range throws
                ' OverflowException, which is logged and gives False.
                cmd.Parameters.Add(New OracleParameter("SUB", CInt(mudtSNAME(0).mlngSUB)))
                Using rdr As OracleDataReader = cmd.ExecuteReader()
                    ' Only the first row is used; when there is no row, False is returned without
                    ' logging and NAME and VALUE1 keep their earlier values.
                    If Not rdr.Read() Then Return False
                    ' Null columns become "" and 0, so a found row never leaves Nothing in the
                    ' record.
                    mudtSNAME(0).mstrNAME = If(rdr.IsDBNull(0), "", rdr.GetString(0))
                    mudtSNAME(0).mdecVALUE1 = If(rdr.IsDBNull(1), 0D, rdr.GetDecimal(1))
                    Return True
                End Using
            End Using
        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(gstrPGMID, strSQL, ex)
            Return False
        End Try
    End Function
End Class

'システムクラス
Public Class ClsSYSTM
    Inherits ClsMaster

    Public Structure udtSYSTM
        Dim mintKAISYA As Integer
        Dim mintHAJIME As Integer
        Dim mintSIME As Integer
    End Structure
    Public mudtSYSTM(0) As udtSYSTM

    Public Sub subシステム_Clear_All()
        ' Also zeroes KAISYA, so the caller must set KAISYA after clearing and before calling
        ' fncシステム_get.
        mudtSYSTM(0) = New udtSYSTM
    End Sub

    '期首月（HAJIME）と締日（SIME, 0=月末）
    Public Function fncシステム_get() As Boolean
        ' Only the first row is read, and both columns are read as Int32 without a null check; a
        ' null SIME raises an error after HAJIME has already been stored, and that error is logged
        ' and returns False.
        Dim strSQL As String = "SELECT HAJIME, SIME FROM SYSTM WHERE KAISYA = :KAISYA"
        Try
            Using cmd As New OracleCommand(strSQL, mcnnMate)
                cmd.Parameters.Add(New OracleParameter("KAISYA", mudtSYSTM(0).mintKAISYA))
                Using rdr As OracleDataReader = cmd.ExecuteReader()
                    If Not rdr.Read() Then Return False
                    mudtSYSTM(0).mintHAJIME = rdr.GetInt32(0)
                    mudtSYSTM(0).mintSIME = rdr.GetInt32(1)
                    Return True
                End Using
            End Using
        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(gstrPGMID, strSQL, ex)
            Return False
        End Try
    End Function
End Class
