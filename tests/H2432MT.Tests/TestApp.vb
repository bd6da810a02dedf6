Option Strict Off
Option Explicit On

Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs the program on one UI thread, as Sub Main does, and drives its modal windows.
Public Module TestApp
    Private mfrmPump As Form
    Private ReadOnly mobjLock As New Object

    ' Runs the action on the one UI thread (Windows Forms wants a single thread).
    Public Sub OnUI(ByVal action As Action)
        SyncLock mobjLock
            If mfrmPump Is Nothing Then
                Dim ready As New ManualResetEvent(False)
                Dim th As New Thread(Sub()
                                         mfrmPump = New Form With {.ShowInTaskbar = False, .Opacity = 0}
                                         Dim h = mfrmPump.Handle
                                         ready.Set()
                                         Application.Run()
                                     End Sub)
                th.IsBackground = True
                th.SetApartmentState(ApartmentState.STA)
                th.Start()
                ready.WaitOne()
            End If
        End SyncLock
        Dim err As Exception = Nothing
        mfrmPump.Invoke(Sub()
                            Try
                                action()
                            Catch ex As Exception
                                err = ex
                            End Try
                        End Sub)
        If err IsNot Nothing Then Throw New Exception(err.Message, err)
    End Sub

    ' The next window of type T (or any window when T is Form; of that class name when given)
    ' that opens gets the action, run from a timer on the UI thread while its modal loop runs.
    Public Sub WhenShown(Of T As Form)(ByVal action As Action(Of T), Optional ByVal strClass As String = Nothing)
        Dim before As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        Dim tmr As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                     If Not before.Contains(f) AndAlso TypeOf f Is T AndAlso f.Visible AndAlso (strClass Is Nothing OrElse f.GetType().Name = strClass) Then
                                         tmr.Stop()
                                         action(DirectCast(f, T))
                                         Return
                                     End If
                                 Next
                             End Sub
        tmr.Start()
    End Sub

    ' Answers the next save dialog: the file name typed and Save pressed, or Cancel when Nothing.
    Public Sub AnswerSaveDialog(ByVal strFile As String)
        WhenShown(Of Form)(Sub(f)
                               Dim ctls = f.Controls.Cast(Of Control)
                               If strFile Is Nothing Then
                                   ctls.OfType(Of Button).First(Function(b) b.Text = "Cancel").PerformClick()
                               Else
                                   ctls.OfType(Of ComboBox).Last(Function(c) c.GetType() Is GetType(ComboBox)).Text = strFile
                                   ctls.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
                               End If
                           End Sub, "DialogForm")
    End Sub

    ' The text a message box (Mono's MessageBoxForm) shows.
    Public Function MsgText(ByVal f As Form) As String
        Dim fld = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
        Return If(fld Is Nothing, f.Text, fld.GetValue(f))
    End Function

    ' Starts the program as Sub Main does, and runs the host form's Load.
    Public Function Load() As mFrmH2432MT
        subObject_New()
        gdtbMain = New DataTable
        Dim frm As New mFrmH2432MT
        Call CallPrivate(frm, "mFrmH2432MT_Load", frm, EventArgs.Empty)
        Return frm
    End Function

    ' Runs the host's Shown handler; the action works on the open dialog, which is then closed.
    Public Sub RunDialog(ByVal frm As mFrmH2432MT, ByVal act As Action(Of Frmプリント範囲))
        Dim err As Exception = Nothing
        OnUI(Sub()
                 WhenShown(Of Frmプリント範囲)(Sub(dlg)
                                                Try
                                                    act(dlg)
                                                Catch ex As Exception
                                                    err = ex
                                                Finally
                                                    dlg.Close()
                                                End Try
                                            End Sub)
                 CallPrivate(frm, "FrmH2432MT_Shown", frm, EventArgs.Empty)
             End Sub)
        If err IsNot Nothing Then Throw err
    End Sub

    Public Function CallPrivate(ByVal obj As Object, ByVal name As String, ParamArray args() As Object) As Object
        Try
            Return obj.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(obj, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Public Function GetPrivate(ByVal obj As Object, ByVal name As String) As Object
        Return obj.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(obj)
    End Function

    ' The program's INI folder (the test folder).
    Public ReadOnly Property IniPath As String
        Get
            Return Application.StartupPath & "/INI/"
        End Get
    End Property

    ' Runs SQL on the database that the settings file names.
    Public Sub Sql(ByVal ParamArray statements() As String)
        Dim cs As New ClsCommDB With {.mstrPATH = Application.StartupPath}
        cs.pfc共通開始()
        Using cnn As New OracleConnection(cs.Xml初期設定.Xmlオラクル)
            cnn.Open()
            For Each s In statements
                Using cmd As New OracleCommand(s, cnn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ' Empties the masters and summary tables (the messages and SYSTM company 1 stay).
    Public Sub ClearData()
        Sql("TRUNCATE TENPO, DBNRI, BUMON, SIIRE, MAKER, SNAME, ZAIZM, SITZM, IDOTZ, URTZM",
            "DELETE FROM SYSTM", "INSERT INTO SYSTM VALUES (1, 4, 0)")
    End Sub
End Module
