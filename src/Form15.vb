' Runs as a tray tool that switches tracing on and off for a server product whose install folder
' is read from the registry. Load reads that folder, builds the tracelog path and stop command
' from it, and stops any running session. The Trace menu item writes and runs a batch file that
' starts a session and enables many providers; clicking it again stops the session and offers to
' pack the trace into a CAB on the desktop. The Internalsite item edits a trace flag in an include
' file under the install folder. The three fields are filled in Load and read by every later
' handler, so Load must succeed first.
Imports Microsoft
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.FileIO
Imports System.IO
Imports System.Security.AccessControl

Public Class Form15
    ''' <summary>
    ''' Typed as Object because the registry read returns Object; the &amp; operator still
    ''' concatenates it as text in every path built below.
    ''' </summary>
    Dim sInstallPath As Object = ""
    ''' <summary>
    ''' Full path of the tracelog executable, reused both for the stop command and for each line of
    ''' the generated batch file.
    ''' </summary>
    Dim sTraceLoggerPlace As Object = ""
    ''' <summary>
    ''' Stop command built once in Load and shared by Load and the stop branch of Trace_Click.
    ''' </summary>
    Dim sTraceOff As Object = ""

    Public Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' GetValue returns Nothing when the value is missing and can throw when the key path
            ' is unusable; both cases reach the same Catch.
            sInstallPath = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WhaleCom\e-Gap\Configuration", "InstallPath", Nothing)
            If sInstallPath Is Nothing Then Throw New Exception("InstallPath not found")
        Catch
            MsgBox("Please run this program only on a UAG server!")
            ' Application.Exit does not end the current method, so Exit Sub is what keeps the
            ' lines below from running with a Nothing install path.
            Application.Exit()
            Exit Sub
        End Try
        sTraceLoggerPlace = sInstallPath & "\common\bin\tracing\tracelog.exe"
        sTraceOff = sTraceLoggerPlace & " -stop Forefront_UAG"

        ' Attaches the menu whose items are handled here (Trace, Internalsite, About,
        ' ExitProggie), so every action is reached from the tray icon.
        NotifyIcon1.ContextMenuStrip = ContextMenuStrip1
        ' Stops any session left running, so no trace is active while the Trace item starts in its
        ' start state; the call does not wait for the command to finish.
        Shell(sTraceOff, AppWinStyle.Hide)
        Try
            ' Forces the include file's flag to false at startup; a failure is only shown and Load
            ' still completes.
            DisableInternalSite()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs on every tick, so the form is hidden again whenever it becomes visible, not just once.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Initialize()
    End Sub

    Private Sub Initialize()
        'Hide form on startup.

        If Me.Visible Then
            Me.Hide()
            Me.Visible = False
        End If
    End Sub
    Private Sub ExitProggie_Click(sender As System.Object, e As System.EventArgs) Handles ExitProggie.Click
        Application.Exit()

    End Sub

    Private Sub About_Click(sender As System.Object, e As System.EventArgs) Handles About.Click
        MsgBox("UAG Trace Tool (c) 2012 By WellaVik")
    End Sub

    Private Sub Trace_Click(sender As Object, e As EventArgs) Handles Trace.Click
        ' The item's caption is the only record of whether a trace is running, so both caption
        ' strings here and in the Else branch must stay exactly in step.
        If Trace.Text = "Start Trace" Then
            Trace.Text = "Stop Trace"
            NotifyIcon1.Text = "Trace Running"
            Dim BatchContent As String = ""

            ' Batch lines are joined with vbCrLf so each set or tracelog call is its own command
            ' in the .bat file.
            BatchContent = BatchContent & "set TRACE_FORMAT_SEARCH_PATH=" & sInstallPath & "\common\bin\tracing;" & vbCrLf
            ' Doubled percent signs are batch escapes, so the variable ends up holding single
            ' percent signs when the batch runs.
            BatchContent = BatchContent & "set TRACE_FORMAT_PREFIX=[%%9!d!]%%8!04X!.%%3!04X! %%4!s! [%%1!s! %%!FUNC! %%2!s!] %%!LEVEL!: " & vbCrLf
            ' The start command writes to the .bin file under C:\Windows\debug that the stop
            ' branch later checks and packs; the path is quoted because the install folder may
            ' contain spaces.
            BatchContent = BatchContent & """" & sTraceLoggerPlace & """ -start Forefront_UAG -UsePerfCounter  -cir 400 -flags 31 -f ""C:\Windows\debug\Forefront_UAG.bin"" -guid #E1C4203D-185A-42ba-AC71-9EF0FCAF28E7" & vbCrLf
            ' Each GUID is appended right after the trailing "#", giving one enable command per
            ' provider.
            Dim FlagString As String = "-enable Forefront_UAG -flags 31 -guid #"
            Dim GUIDS As String = "BFE6AB21-1AF6-4ba2-8036-7528CA9BD67C;55a3ff86-3ba8-4edb-ab9d-0db273ebfec1;af3acefe-0946-48fc-8832-a110ebfc68a6;69C0C507-B9FD-45b5-8902-CFC378D31363;e1666283-6e84-4ddb-ae9a-d2773c3a2908;972FB9C3-EC8D-48F3-9427-48C26D692A01;3c096b6b-8a01-435c-8080-edcdbb3b0a8f;4006b22b-c895-4325-a8b3-e890a37c67cd;19932aa2-8a83-46da-9110-c2642ace6f8c;a665c728-a0ad-4695-87e0-e40e5ed855d1;d0bae028-f461-45f4-88d5-720795cd08b3;33199608-8b8e-457a-bcb6-c324ad6d71ab;8fe206df-add4-47d8-8529-d2da6749af52;4f238e76-e8f4-4960-930a-268de9286c69;c4ad9872-3c9b-4c4a-bd88-28d9e77cdad5;12bf8a35-2af6-4ad4-ae94-684e651598ee;06853cd0-280d-4cfc-a57e-950c03c8ebf4;27a0b8a4-8e5c-466c-bcb5-bf66034b551d;E60858D9-EF37-4908-8395-A3628B7EF7C3;8BFC5761-AB47-4b90-A82C-E5417F038497;4EF1D121-20D2-402d-A499-00392E7E49E5;1FFEA167-0089-4ae4-86B5-B728540C0B96;D7AAE274-5DD0-41d7-983C-D13F556A705D;E0DCA425-D0E9-405f-81EB-162E1347F3D7;8D4F0043-1345-48f8-9411-44953301D2DD;B95B4072-A344-4585-A76B-B1700858B739;CAA4511F-FA82-4d98-AC59-CF56B8595543;05AF2312-3082-4c73-BD25-4543775F5AB8;B0CF714A-DC3E-4a48-9199-8D591E7EE59B;CFA46298-7AA3-41ba-97B0-7C49FCEB15C8;33F8A838-929B-46b7-B5CD-A244F9AF74F6;8BA0D6B6-68FA-403a-BA67-59EF46195B5C;1B344BCB-8E83-44d6-B222-5E2C2BEBE52B;14B5303F-14BA-4A1D-AA64-CBC923491684;CBCCFC17-CC14-4698-81A5-3B948C5D7E85;3C6FBEE4-68A5-488D-9739-24C7E1D24C2F;D4C08FF6-33EA-4909-ACD6-3CC5B87F50E2;C42AE49C-35FC-4131-B1DC-F7C83E88D92F;AB8C2EBD-6391-4170-A0BD-1311471E4986;E9A81540-D119-4f47-A692-466396267F7F;1BA49E62-BF9D-414e-9298-9B99F2B09DEC;F20469C7-D882-4c16-8741-D805D7152FFB;831D723E-7120-4e4a-8B07-8BBAC450B55F;22354721-2D39-49b2-A0D1-0C9203C4B24E;39E1654B-6DB4-4ffb-AE02-A87296B5320B;0457A83E-B14C-46f2-B286-7971534484DE;8F713543-6264-4861-A0A8-6B2CA8A68B03;c5b96fc6-75ed-4125-95ac-1feecfa0dcc0;75219f4a-556a-4e74-a268-418764736c5e;21305573-2648-42f3-83ac-bfb3db149559;6e9a2753-1207-4bfc-ba28-ed1942ceda34;145dcd4f-76ac-4d1f-a9d8-d8ab576570e7;5520e572-ccd1-4fc1-bd26-6f8cc7aa0fbc;f2aa575b-feeb-42f0-9966-1816f655fe4d;f2b67081-809c-4c11-90a7-62aa5c889dd5;c7461cf3-d4b6-4923-94be-5540a3fb33a9;b97d1403-af1a-470a-9b77-8455bf8c510d;fe84180b-7190-4613-98cc-adf8ce04848f;bf95b6fa-9042-4f21-9c78-6e2eabc3ed0c;844dd004-1a35-4d9e-8829-096e564dc9b0;45290e37-fea0-45ff-8cc9-47cca972357e;aedd28cd-3b5c-4ea5-8775-3d3a4567028e;aced9156-e2df-4c35-8778-45e8ae499199;8d538306-3067-4199-a628-62b271e0e223;74330861-5dd4-4cfc-bc3d-aec2625d3a3f;80395502-66b0-4e85-a569-a02215f1eab2;1806cb15-16da-4c81-921a-83cd9613c3b7;8a6dd3b0-d2d5-4a9e-9b93-0015780013b7;79a4157a-8b3b-4659-ace9-8f7906f650f0;bc6c7f30-65c5-476f-ac3b-851812c93336;d26efe35-b68b-4a57-a385-4b542bcda092;40b372ce-cc1c-4814-9717-e3651ae01609;a00acb82-9e01-4dc6-a20e-d066ac406753;912f28f2-7c80-47d1-bca9-6d616ce6b032;9ed220a8-eb78-4dbd-95c6-57c8b9a923f8;11781639-1f07-4855-b7eb-d420ff2fbff8;6e98abe0-b0ae-4c10-9e75-83dbf2476c30;bce8d82e-5a1f-43c1-b833-4a8499911f49;25c3aebd-3270-4f40-b59e-885a87d7e509;AD1A13AB-CEC8-4197-BF80-574B541D0391;1D80EBC9-3B06-43ac-B213-CE5652E51323;d4377c8e-f53d-4933-a39e-1cb2500d7ec8;da62ba32-8d75-43a5-9490-3c0d23c32a24;97100727-6403-4aed-8ade-557e68865731;6d79524c-9c2c-467e-b6b0-a2654067d568;f2e698ed-9350-45eb-a1c4-f012c40a5012;a9976e22-c7e7-4ddc-a154-206fe3a69bb7;44e06c11-ade6-44e9-a889-e10cdbad3b24;534a8daa-40f5-4b07-95a7-a06db91abea4;407bc395-1e8b-41bb-bfba-a9b2e333cb7f;dcff6a4d-cd5f-414f-b20a-e97202e1c69a;091c5674-78db-440c-8479-c66a6e66cfb3;44f476c8-d52b-4a2b-81a0-ec4bbd5196de;bc7390ce-b86e-487e-ba88-28f73d2dfcb6;e89e29bc-1858-476f-ae4b-3e518463bcc9;e0ab2800-8dba-45f5-81b3-d26853b01588;c1d65490-88ed-47e2-9dc9-b89dc90af4bc;bd932394-f01d-42d1-9b21-7ef8ec6f697d;E5AD8B79-3790-4acb-BCC3-7332F56E2483;d1bb4776-b311-44e5-9ddb-9ff3f9845e46;e283da90-1277-4aea-8f03-464086a29ce2;9C251EF0-70E6-40fd-B408-14021EC010E4;cc0c03d1-bbad-459e-8614-14ee3762b4a5;d120813f-17f3-4af2-bd1e-58a0362e2ff3;ed6ca1ad-4ed9-4733-8de8-6f99580145fe;b5791753-8a6e-40b0-922d-05a40e526987;b5193c8c-365b-409d-a314-337a5f24e1b3;ffb1dc75-9a97-4540-8ebc-af3adcb4b1b9;7212ce1e-c1ad-46a9-a542-dd083bf2ee63;26ad9bd6-c810-4302-8157-f77d3dce7583;e776171f-5a78-4ab0-af8d-d9397f641ef0;5fa688f3-fe2f-4e04-86a6-40756c47e3b2;2f613b64-6e81-4358-82ce-10de2fbc9f3f;4cacc37b-27bd-4faa-b3de-837d7870360d;fdd17f0d-bc6e-4ace-a428-6f5570a82853;f89256a3-6e34-43df-ae74-8f2b68633a25;1d41c498-3958-49f4-b339-e8b479aa865d;fe26bc6a-90b9-4608-82c1-cd523dff682c;331324e5-35e1-4dbe-90ca-c56c9bf041a3;fbfb1b58-433e-4c73-a4e5-3f71aa648b68;eba2b0db-77e2-42db-9e71-1d1268b5034b;5439aaf5-366f-4eba-9d36-3e01dcfb0e65;717e852e-6b65-402f-a2cf-378b098f786f;f5107533-52f7-45b6-8817-af38775d6164;afed9151-d919-4c99-b7ce-b7b63f5079f6;d30e82b5-7f7c-4ecd-b680-5087661451f9;5c870fde-102b-41bf-b89c-495a15cadaaa;d1590392-f524-4e2c-a7ad-a894e9e1cab6;666a1a05-f61c-4192-826a-aad27165486e;87306126-d045-4d73-ae77-fde2d802d132;179b2b6f-8b0f-4dc1-b091-1459948bfc68;0853aa9a-39c7-44d2-b9da-d959c461ba3f;a3b76fda-5d06-4099-9bb2-f5ce7dbef0f3;92e800ab-a8c9-4fe7-93ff-23316ec9ffe7;0bd9be0d-95aa-4f87-9bef-a52226203f15;d26adb08-7fca-4fec-9b7e-36a5450a1d1a;f12cfc70-4e4c-442d-826c-3b6fe5a6bad9;7bda7e73-41ab-4f7b-95b0-4dee26e323dd;97f91621-3ff7-4570-bc2c-193a68dc2613;5ebfb7f4-375b-4633-a581-46c8db2b4b19;12706790-10ff-488a-9a6f-c5ede509ba4c;e8292c67-52ca-4a59-855e-07d81bb441c5;9ad252a5-cb69-49ed-bd0d-5e7bb13a9eb4;c15fac9e-2729-4411-9215-6bc70c7deb16;42fa771a-fc9d-4e9d-bda2-f7cea1c0b8a3;5313c758-5c27-49e6-bacf-920f574ca6de;23ff9285-091f-4603-8c2a-7c7431f800c4;c0728be1-6c49-4a16-a79d-ed47e3fdde2b;3e9a4d66-0686-48eb-8e89-1c3223f1daf1;a9b725da-a2f8-4824-b357-3cdcdd538a79;d27393aa-98f4-41c5-addf-a51993099a9e;1d3f8b01-3555-4b03-add7-6152da821ef8;f6756f1a-9420-4270-ad1d-08f8c1c2a69f;4ac6c937-a731-4b32-a284-83b0db8af6af;2ea36689-f42e-43e6-93ed-bafe53157809;40e91c17-a33a-46e4-a8a5-4e4595404dca;b809fb7c-95ab-43cd-84f5-f8ca23eff5fd;ce325176-f8bf-46b2-a977-33bcd560e47a;536d65ea-4acb-4371-ba20-ff38eb6a7181;5469ecc6-0b4d-4012-8f91-a108d51a2834;5b597838-a2a5-4408-a664-d125efa671dc;829ce238-4d0f-4c1a-823c-3c6a4169dc6d;c327fbed-d704-4032-99f0-899619463e22;0d2e7b40-32a3-4bd0-a2af-7c20791cdf0c;6424d2f8-ca2f-4709-993c-852d4589c1a5;2d6b350d-14db-421b-a896-21d3147f194f;f7e201e4-2d0a-49dd-9ed1-c453c6196a83;f85f5d34-8db6-4931-a607-468009151a71;bda7160d-1ebc-4085-8738-7a096484987e;a6b78314-9ffc-4618-971c-d080849b9718;9cec2e68-fe40-4926-b86f-af5d0dc9cd49;c6eda498-634f-4944-b3e6-0a5a2ab8db98;13962b3d-7714-47ea-b908-8d606a8a857d;f83b5c26-c014-4fa0-bbd1-97a8d534a62d;9ada40d4-5791-4fee-9273-a28b60222dda;899da5d1-33ec-443a-a8f4-e03fd577d278;c87085b5-764d-41ed-b0a0-f0ff5d110583;7a906897-ddd6-41b8-82f5-66bee1b35277;76d792ad-f20f-43ce-8e75-c279468d298e;8650aa8f-b32a-46c2-a8a6-d915c8b8caf8;523a3d20-0529-4a44-83c2-491365b92cbd;4e69822d-2ba8-4a07-bb83-649a992e6092;9D940128-EE7D-49b7-B168-C9C590CFFC63;524BB609-D3B4-4676-823D-BAD0551799FF;68752b6b-5df8-48de-9ecd-6f28da1bf18e;b66ad0fd-d984-4d29-be95-338e340c99d3;DF51796C-A1F4-49aa-87B5-719D6ED4701C;1667e057-5955-4d02-a68c-26bb4e9b4532;5c25b30b-a155-4772-a828-f2b21f4d7c09;3f05625b-6145-4272-8903-44b00e3ecb2a;2decef98-f244-4f82-ba12-5a97a4dff296;adc46f5b-5825-4ee9-b175-05b4ebc3a660;2018d52b-95e7-480f-8693-926e233339fd;4eca4991-4374-4d95-b171-04cb64917863;f538093c-bb5d-4788-afc6-fc07ab88c288;e88e1b85-111b-438c-9126-19f2c42ab0c6;0abd630a-44a3-45d8-96dc-788814341c6d;2ea8afe9-fd15-426c-b574-2c10f00479f8;17590fa6-1d47-46f3-a528-50a44cb6e0ee;7a793523-fc26-4b73-bf68-4d28af7fb241;2c36895a-4597-450b-989d-b86d4a799fee;53345462-c0c8-42f6-a11a-27e080911156;dcb365fc-3765-455a-8da8-e5184be3df4d;5494f5eb-f913-48e4-a8a9-6336b7fbf830;d1189392-3179-415f-a72a-ad70599b81e1;a645f808-7750-49cf-ae89-c8015ba1aa35;c659cfb4-9fe0-424d-9f73-13c7745ffff3;9570a0d4-b53c-44b0-a1cd-968df5bdee67;996c85c2-447a-40f7-84d6-42ec99e1d4da;355a4b25-f9ab-4ed5-a018-fdb52aba0ece;bb19672a-38c2-449a-ab96-5ec4fa8e0ecf;c83f4da2-75c6-48c9-abd5-3654c03c8d62;59013094-e03e-4d68-b493-24d38217bd62;10ff1420-7f35-4080-a305-c3cf5fd85fef;1abfb393-8d22-4a4a-af46-035fc907560f;D5B327F0-704A-4fc1-BFC5-F6B411CCE1E4;205fe05c-8b8d-4b2b-923c-b884c8fca665;CF2F68FE-39B9-452a-8097-80BFF622DF7C;"
            ' TrimEnd drops the final semicolon first; without it Split would yield an empty last
            ' element and the loop would write an enable line with no GUID.
            Dim sFlagsArray() As String = Split(GUIDS.TrimEnd(";"c), ";")
            ' UBound covers every element, e.g. a list "A;B;" becomes {"A","B"} and produces two
            ' enable lines.
            For LoopCounter As Integer = 0 To UBound(sFlagsArray)
                BatchContent = BatchContent & """" & sTraceLoggerPlace & """" & " " & FlagString & sFlagsArray(LoopCounter) & vbCrLf
            Next
            Dim Fsw As StreamWriter

            ' The StreamWriter(path) constructor overwrites any TraceOn.bat left in Temp from an
            ' earlier start.
            Fsw = New StreamWriter(My.Computer.FileSystem.SpecialDirectories.Temp & "\TraceOn.bat")
            Fsw.Write(BatchContent)
            Fsw.Close()
            ' Shell does not wait here, so the menu reports a running trace while the batch may
            ' still be enabling providers.
            Shell(My.Computer.FileSystem.SpecialDirectories.Temp & "\TraceOn.bat", AppWinStyle.Hide)
        Else
            Trace.Text = "Start Trace"
            NotifyIcon1.Text = "Trace Stopped"
            ' Waits for the stop command to return, so the .bin file is checked and packed only
            ' after the session has ended.
            Shell(sTraceOff, AppWinStyle.Hide, True)
            Dim sTranslateFile As String
            ' Now() is turned into text and its colons and slashes are replaced because they are
            ' not allowed in file names, e.g. a time part "10:15:30" becomes "10-15-30".
            sTranslateFile = Replace(Now(), ":", "-")
            sTranslateFile = Replace(sTranslateFile, "/", "-")
            ' Quoted with ControlChars.Quote when passed to makecab, because the desktop path may
            ' contain spaces.
            Dim sOutFile As String = My.Computer.FileSystem.SpecialDirectories.Desktop & "\UAG_Trace_" & System.Environment.MachineName & "_" & sTranslateFile & ".cab"
            Dim mResult As MsgBoxResult
            mResult = MsgBox("Create CAB file " & sOutFile & " on your desktop?", MsgBoxStyle.YesNo)
            If mResult = MsgBoxResult.Yes Then
                ' The existence check must come first, because reading Length from FileInfo for a
                ' missing file throws.
                If Not My.Computer.FileSystem.GetFileInfo("c:\windows\debug\forefront_UAG.bin").Exists Then
                    MsgBox("The trace file c:\windows\debug\forefront_UAG.bin was not found.")
                    Exit Sub
                End If
                ' Dividing by 1000000 gives decimal megabytes, e.g. 25,500,000 bytes is 25.5 and
                ' Int shows 25; a file of exactly 10,000,000 bytes is not over 10 and skips the
                ' extra prompt.
                Dim sizeb As Double = My.Computer.FileSystem.GetFileInfo("c:\windows\debug\forefront_UAG.bin").Length / 1000000
                If sizeb > 10 Then
                    mResult = MsgBox("The trace file appears to be large (" & Int(sizeb) & " MB), so the compression operation may take time. Proceed?", MsgBoxStyle.YesNo)
                    If mResult = MsgBoxResult.Yes Then
                        ' In this branch makecab runs in a visible window and Shell waits for it,
                        ' so Explorer opens only after the CAB is written; the output path is
                        ' quoted as noted above.
                        Shell("makecab c:\windows\debug\forefront_UAG.bin " & ControlChars.Quote & sOutFile & ControlChars.Quote, AppWinStyle.MaximizedFocus, True)
                        Process.Start("explorer.exe", My.Computer.FileSystem.SpecialDirectories.Desktop)
                    End If
                Else
                    ' In this branch Shell does not wait, so Explorer can open before makecab has
                    ' finished writing the CAB.
                    Shell("makecab c:\windows\debug\forefront_UAG.bin " & ControlChars.Quote & sOutFile & ControlChars.Quote, AppWinStyle.Hide)
                    Process.Start("explorer.exe", My.Computer.FileSystem.SpecialDirectories.Desktop)
                End If
            Else
                ' Reached when the user declines the CAB; the trace file stays in place and only
                ' the folder is offered.
                mResult = MsgBox("The trace file is ForefrontUAG.BIN in c:\windows\debug. Open folder?", MsgBoxStyle.YesNo)
                If mResult = MsgBoxResult.Yes Then
                    Process.Start("explorer.exe", "c:\windows\debug")
                End If
            End If
        End If
    End Sub

    Private Sub Internalsite_Click(sender As Object, e As EventArgs) Handles Internalsite.Click
        Try
            ' As with the Trace item, the caption holds the state; it is changed only after the
            ' file edit returns without an exception.
            If Internalsite.Text = "Enable ASP Tracing" Then
                EnableInternalSite()
                Internalsite.Text = "Disable ASP Tracing"
            Else
                DisableInternalSite()
                Internalsite.Text = "Enable ASP Tracing"
            End If
        Catch ex As Exception
            ' trace.inc could not be read or written, so the menu text stays as it was.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the whole include file, replaces every exact "trace_on = false" with "trace_on =
    ''' true", and writes the text back over the file.
    ''' </summary>
    Private Sub EnableInternalSite()
        Dim strContents As String
        Dim objReader As StreamReader
        Dim traceincfile As Object
        Dim objWriter As StreamWriter
        traceincfile = sInstallPath & "\von\InternalSite\inc\trace.inc"
        ' Any failure to open the file throws to the caller, which shows the message; Load and
        ' Internalsite_Click both catch it.
        objReader = New StreamReader(New FileStream(traceincfile, FileMode.Open, FileAccess.Read))
        strContents = objReader.ReadToEnd()
        ' The reader is closed before the writer opens the same file, so the file is not held open
        ' twice.
        objReader.Close()
        ' Replace is case-sensitive and needs the exact spacing shown; if no match exists the file
        ' is rewritten with its text unchanged.
        strContents = Replace(strContents, "trace_on = false", "trace_on = true")
        ' Passing False for append makes the writer overwrite the file rather than add the text to
        ' its end.
        objWriter = My.Computer.FileSystem.OpenTextFileWriter(traceincfile, False)
        objWriter.Write(strContents)
        objWriter.Close()
    End Sub

    ''' <summary>
    ''' Mirror of EnableInternalSite with the replacement reversed; Load and Internalsite_Click both
    ''' call it.
    ''' </summary>
    Private Sub DisableInternalSite()
        Dim strContents As String
        Dim objReader As StreamReader
        Dim traceincfile As Object
        Dim objWriter As StreamWriter
        traceincfile = sInstallPath & "\von\InternalSite\inc\trace.inc"
        objReader = New StreamReader(New FileStream(traceincfile, FileMode.Open, FileAccess.Read))
        strContents = objReader.ReadToEnd()
        objReader.Close()
        ' Same exact, case-sensitive match as in EnableInternalSite, so text spaced any other way
        ' is left as it is.
        strContents = Replace(strContents, "trace_on = true", "trace_on = false")
        objWriter = My.Computer.FileSystem.OpenTextFileWriter(traceincfile, False)
        objWriter.Write(strContents)
        objWriter.Close()
    End Sub
End Class
