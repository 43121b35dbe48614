Imports System.Configuration.Install
Imports System.ComponentModel
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Environment
Imports Microsoft.Win32
Imports System.ServiceProcess
Imports System.Drawing.Printing
''' <summary>
''' RunInstaller(True) lets the setup's custom action find and run this class.
''' </summary>
<RunInstaller(True)> Public Class Installer1
    Inherits System.Configuration.Install.Installer

    'Installer overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add initialization code after the call to InitializeComponent

    End Sub

    Public Overrides Sub Commit(ByVal savedState As System.Collections.IDictionary)
        MyBase.Commit(savedState)

    End Sub

    Public Overrides Sub Install(ByVal statesaver As System.Collections.IDictionary)
        MyBase.Install(statesaver)
        Dim Installed As Boolean = False
        Dim fInstalled As Boolean
        Dim path As String
        Dim machine As String
        path = Context.Parameters.Item("targ")
        machine = Environment.MachineName
        Dim fServerInstalled As Boolean = False
        Dim servicenamesql As String = "MSSQL$SYDEVIK"
        Dim scsql As New ServiceController(servicenamesql)
        Try
            ' Reading Status throws when no service has this name, which is how absence is
            ' detected. gWebGravaLog keeps its own errors, so an unreachable web log stops no step.
            gWebGravaLog(servicenamesql & ": " & scsql.Status.ToString())
            fServerInstalled = True
        Catch ex As Exception
            gWebGravaLog("Não tem " & servicenamesql & " Instalado")
            fServerInstalled = False

        End Try
        If Not fServerInstalled Then
            If MsgBox("Atenção, não tem o SQL Server instalado, continua assim mesmo ?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                gWebGravaLog("Desistiu da instalação")
                NavigateWebURL("http://www.softwarehouse.example/Help/faq001_sqlexp.htm")
                ' An exception thrown from Install makes the installer roll back, so answering No
                ' aborts the whole setup.
                Throw New InstallException("SQL Server não foi instalado, verifique o documento em PDF para solucionar este erro")
            Else
                gWebGravaLog("Continuou sem o SQL Server Instalado")
            End If
        End If


        If fServerInstalled Then
            Installed = True
            gWebGravaLog("Tem SQL Instalado")
            '' check his status
            If scsql.Status.Equals(ServiceControllerStatus.Stopped) Or scsql.Status.Equals(ServiceControllerStatus.StopPending) Then
                Try
                    '' start the service if the current status is stopped.
                    scsql.Start()
                    ' Waits up to a minute for Running; a service that stops again times out here.
                    scsql.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromMinutes(1))
                    gWebGravaLog("The service is now " + scsql.Status.ToString())
                    Installed = True
                Catch ex As Exception
                    gWebGravaLog("Error in starting the service: " + ex.Message)
                    Installed = False
                End Try
            End If
            ' This stays True when the service was already running; only a failed start clears it.
            If Installed Then
                fInstalled = False
                ' Late-bound COM object, so its members are resolved at run time.
                Dim sqlserver1 As Object = Nothing
                Try
                    sqlserver1 = CreateObject("SQLDMO.SQLServer")
                    sqlserver1.LoginSecure = True ' Windows mode
                    ' Windows authentication is used, so no login or password is passed.
                    sqlserver1.Connect(machine & "\SYDEVIK", Nothing, Nothing)
                    gWebGravaLog("Abriu o Banco de dados - WindowsMode")
                    fInstalled = True
                Catch ex As SqlException
                    gWebGravaLog("Connect WM:" + ex.Message.ToString)
                    fInstalled = False
                Catch ex As Exception
                    gWebGravaLog("Connect WM:" + ex.Message.ToString)
                    fInstalled = False
                End Try
                If fInstalled Then
                    Dim qtd As Integer = sqlserver1.Databases.Count
                    Dim i As Integer
                    Dim Achou As Boolean = False
                    ' DMO collections start at 1. With no databases the loop is skipped and the
                    ' attach is attempted.
                    For i = 1 To qtd
                        ' The name match ignores case.
                        If UCase(sqlserver1.Databases(i).name) = UCase("sydevikdb") Then
                            Achou = True
                            Exit For
                        End If
                    Next
                    If Not Achou Then
                        Dim sArq As String
                        Dim sArqLog As String
                        ' The path is concatenated as is, so "targ" must end with a separator. For
                        ' example, "C:\App\" gives "C:\App\sydevikdb_Data.MDF".
                        sArq = path + "sydevikdb_Data.MDF"
                        sArqLog = path + "sydevikdb_log.ldf"
                        Dim sFilenames As String
                        ' Builds "[C:\App\sydevikdb_Data.MDF ],[C:\App\sydevikdb_log.ldf]" for
                        ' the example path.
                        sFilenames = "[" + sArq + " ],[" + sArqLog + "]"
                        Try
                            ' An attach failure is only logged, and setup still completes.
                            sqlserver1.AttachDB("sydevikdb", sFilenames)
                            gWebGravaLog("Attachou o Banco de Dados")
                        Catch ex As SqlException
                            gWebGravaLog(Trim(ex.ErrorCode) + "-" + ex.Message.ToString)
                        Catch ex As Exception
                            gWebGravaLog(Trim(Err.Number) + "-" + ex.Message.ToString)
                        End Try
                    Else
                        gWebGravaLog("sydevikdb já anexado")
                    End If
                End If
                If fInstalled Then sqlserver1.DisConnect()
                sqlserver1 = Nothing
            End If
        End If
        scsql.Dispose()
        scsql = Nothing
    End Sub
    Private Sub NavigateWebURL(ByVal URL As String, Optional ByVal browser As String = "default")
        If browser <> "default" Then
            Try
                Process.Start(browser, URL)

            Catch ex As Exception
                'If the specified browser was not available, try the default
                Process.Start(URL)
            End Try
        Else
            Process.Start(URL)
        End If

    End Sub

    'Loga o que aconteceu com este computador na nossa base de dados
    Public Sub gWebGravaLog(ByVal vLog As String)
        'Loga no Web
        Dim myLog As New br.com.sydevik.www.validaempresa
        Dim WMacAddress As String = gFunGetMacAddress()
        Dim WMachine As String = System.Environment.MachineName
        Dim WOsVersion As String = System.Environment.OSVersion.Version.ToString()
        Try
            myLog.gravalog(WMacAddress, "INSTALL", vLog, WOsVersion, WMachine)
        Catch ex As Exception
        End Try
        myLog = Nothing

    End Sub

End Class
