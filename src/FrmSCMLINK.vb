Public Class FrmSCMLINK

    Private spID As String
    Private spServerIP As String

    Private spWebUrl As String

    Private Sub Frm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Cursor = Cursors.WaitCursor

            Dim args() As String = Environment.GetCommandLineArgs()

            If args.Length < 2 Then
                MsgBox("비정상적으로 접속하였습니다.", MsgBoxStyle.Critical, Me.Text)
                End
            End If

            If args(1) = "" Then
                MsgBox("비정상적으로 접속하였습니다.", MsgBoxStyle.Critical, Me.Text)
                End
            End If

            Dim work() As String = args(1).Split("|"c)

            spID = work(0)
            spServerIP = work(1)

            spWebUrl = "http://" + spServerIP + "/CoreErpLiteBiz"

            s_Start()


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, Me.Text)
            Me.Close()
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub


    Private Sub s_Start()
        Try
            'CAS 인증을 설정해준다
            F_CasPool_Setting2()

            Dim objForm As Form = GetEXE()

            If Not objForm Is Nothing Then
                objForm.WindowState = FormWindowState.Maximized
                Me.Hide()
                Application.DoEvents()
                Me.Cursor = Cursors.WaitCursor
                objForm.ShowDialog()
            Else
                MsgBox("메인폼 LOAD 실패", MsgBoxStyle.Information, Me.Text)
                Exit Sub
            End If

            Me.Dispose()
            Exit Sub


        Catch ex As Exception
            Throw ex.GetBaseException()
        Finally

        End Try
    End Sub


    Private Function F_CasPool_Setting2() As Boolean
        Dim UniversalGroup As System.Security.Policy.UnionCodeGroup
        Dim PolicyObjects As System.Collections.IEnumerator
        Dim MachSecPolicy As System.Security.Policy.PolicyLevel = Nothing
        Dim strCasName As String = "SCM" + spServerIP

        Try

            '-- MachSecPolicy를 읽는다.
            Try
                PolicyObjects = System.Security.SecurityManager.PolicyHierarchy()
            Catch ex As Exception
                MsgBox("보안파일을 설치합니다.", MsgBoxStyle.Information, "보안파일설치확인")
                System.Diagnostics.Process.Start(Me.spWebUrl + "/COREERPDLLSTART/Allow.msi")
                Return False
            End Try

            Do While (PolicyObjects.MoveNext())
                Dim PolicyLevel1 As System.Security.Policy.PolicyLevel
                PolicyLevel1 = PolicyObjects.Current()
                If PolicyLevel1.Label = "Machine" Then
                    MachSecPolicy = PolicyLevel1
                End If
            Loop

            If MachSecPolicy Is Nothing Then
                Throw New Exception("Machine Policy를 찾을 수 없습니다. 닷넷 프레임웍 설치를 확인해 주세요")
            End If

            '-- ErpLiteMember의 보안 정책이 있는지 확인한다.
            Dim GM1 As System.Security.Policy.CodeGroup = MachSecPolicy.RootCodeGroup
            For Each csg As Object In GM1.Children
                If csg.Name = strCasName Then
                    Return True
                End If
            Next

            ' 1) 멤버쉽 조건 : uri종류의 멤버쉽 조건을 생성한다
            '이 부분의 URL은 코드와 관련된 URL을 사용해야 할거 같다.
            Dim MC1 As New System.Security.Policy.UrlMembershipCondition("http://" + spServerIP + "/*")

            ' 2) 프로그램이 가질수 있는 최대 권한 구하기 ( 완전 신뢰 권한 )
            '       ' 사이트 진영에서 실행된 코드그룹의 경우 최댓값이 "FullTrust" (완전신뢰) 인 FullTrust 권한이므로
            '       ' 최댓값은 아래와 같이 하드코딩해도 된다.
            Dim NPS As New System.Security.NamedPermissionSet("FullTrust")

            'Url에 대한 권한 범위 정하기
            Dim PS1 As New System.Security.Policy.PolicyStatement(NPS)

            '위에서 생성한 집합(멤버쉽 조건, 권한 부여)을 하나로 하여금 코드그룹을 생성한다.
            ' UnionCodeGroup은 생성자로 멤버쉽 조건.권한 부여 조건을 가질 수 있다.
            UniversalGroup = New System.Security.Policy.UnionCodeGroup(MC1, PS1)

            '코드 그룹에 이름 부여 : 정책 document에서 식별됨
            UniversalGroup.Name = strCasName

            '코드 그룹의 사용법에 대한 설명
            UniversalGroup.Description = "코드에서 생성함"

            'this.SecurityMachPolicy 내의 codegroup의 자식요소로 설정,즉 존재하는 코드그룹의 하위코드 그룹 생성
            GM1.AddChild(UniversalGroup)

            '권한을 설정하여준다.
            System.Security.SecurityManager.SavePolicy()
            Return True

        Catch ex As Exception
            MsgBox("보안파일을 설치합니다.", MsgBoxStyle.Information, "보안파일설치확인")
            System.Diagnostics.Process.Start(Me.spWebUrl + "/COREERPDLLSTART/Allow.msi")
            Return False

        End Try

    End Function

    Private Function GetEXE() As Object
        Dim strClass As String
        Dim Path As String


        strClass = ""

        Try
            Path = "http://" + spServerIP

            Dim objHash As Hashtable
            objHash = New Hashtable

            objHash.Add("ID", spID)
            objHash.Add("PWD", "")
            objHash.Add("WEBURL", Path)
            objHash.Add("DLLURL", Path)

            strClass = "CORESCM.MainMdiS"

            Dim objDll As System.Reflection.Assembly
            objDll = System.Reflection.Assembly.LoadFrom(spWebUrl + "/COREERPDLLSTART/" + "CORESCM.EXE")

            Return objDll.CreateInstance(strClass, True, System.Reflection.BindingFlags.CreateInstance, Nothing, New Object(0) {objHash}, Nothing, Nothing)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Class
