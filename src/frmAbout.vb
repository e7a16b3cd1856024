' Shows an about box: a tree of product links and third-party library entries above a painted
' header with the title, edition, version and licence line. The constructor fills the product
' nodes. When showControls is set, it also starts a background thread that reads assembly names
' and marshals each one back through Invoke to AddAssemblyNode on the UI thread. Load adds fixed
' entries chosen by resource name and version. Paint draws the header and positions Label1 and
' Label2 over the text it draws, so they act as click targets. UpdateTimer fades opacity in after
' Load and out after FormClosing, with _isClosing choosing the direction.
Imports System.Reflection, System.Drawing.Drawing2D, System.Threading, System.Runtime.InteropServices, System.Security.Permissions

Public Class frmAbout

#Region " Declares "

    ''' <summary>
    ''' Control.Invoke needs a delegate, so the loader thread hands each AssemblyName to this
    ''' instance and VisitAssembly then runs on the UI thread.
    ''' </summary>
    Private _assemblyVisitor As AssemblyVisitor = AddressOf VisitAssembly

    ''' <summary>
    ''' Created only when showControls is true; FormClosing aborts it if it is still running.
    ''' </summary>
    Private _loaderThread As Thread = Nothing

    ''' <summary>
    ''' Chooses the edition word, where the licence line gets its text, and which items the licence
    ''' menu offers.
    ''' </summary>
    Private _isFreeware As Boolean = False

    Private _isRegistered As Boolean = False

    Private _margins As DwmMargins

    ''' <summary>
    ''' Set by FormClosing; UpdateTimer_Tick reads it to decide whether to fade in or out.
    ''' </summary>
    Private _isClosing As Boolean = False

    ''' <summary>
    ''' Index 0 is the name shown when registered; index 1 is a licence count as text, and an empty
    ''' count drops the bracketed part, e.g. {"ann", "250"} paints "ann (250+ licenses)".
    ''' </summary>
    Public UserInfo() As String = {Environment.UserName, ""}

    ''' <summary>
    ''' Built on the first Label2 click and reused afterwards, so its items reflect _isFreeware at
    ''' that moment.
    ''' </summary>
    Private _licenseMenu As ContextMenuStrip

    ''' <summary>
    ''' Base for the Label1 link and the purchase and donate pages, and also shown in the bottom
    ''' line of the header.
    ''' </summary>
    Private _homeUrl As String = "http://wellevik.com/"

    Private Delegate Sub AssemblyVisitor(ByVal item As AssemblyName)

    ''' <summary>
    ''' Passed by reference to DwmExtendFrameIntoClientArea; the constructor sets every side to 1
    ''' before the call.
    ''' </summary>
    Public Structure DwmMargins
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    ''' <summary>
    ''' Returns an HRESULT as Integer; the constructor ignores it.
    ''' </summary>
    <DllImport("dwmapi.dll")> _
    Public Shared Function DwmExtendFrameIntoClientArea(ByVal hWnd As IntPtr, ByRef pMarinset As DwmMargins) As Integer

    End Function

    <DllImport("dwmapi.dll")> _
    Public Shared Function DwmSetWindowAttribute(ByVal hwnd As IntPtr, ByVal attr As Integer, ByRef attrValue As Integer, ByVal attrSize As Integer) As Integer

    End Function

#End Region

    ''' <summary>
    ''' Target of _assemblyVisitor; because it is reached through Invoke it always runs on the
    ''' form's thread, where touching TreeView1 is allowed.
    ''' </summary>
    Private Sub VisitAssembly(ByVal libraryName As AssemblyName)
        AddAssemblyNode(libraryName)
    End Sub

    ''' <summary>
    ''' Runs on _loaderThread. It picks a list of library files by resource name and
    ''' AppSettings.Version, reads each file's assembly name from the startup folder, and marshals
    ''' it to the UI. A missing or unreadable file throws inside the per-file Try, so that entry is
    ''' skipped and the rest still load. An unrecognised resource name leaves fileNames Nothing and
    ''' adds nothing.
    ''' </summary>
    Private Sub LoadLibraries()
        Dim fileNames As String() = Nothing
        If (AppSettings2._resourceName = "zenbeVio") Then
            fileNames = {"System.Data.SqlServerCe.dll", "System.Data.SqlCe35.dll", "System.Data.SqlCe31.dll", "System.Data.SQLite.DLL", "Npgsql.dll", _
                "MySql.Data.dll", "FirebirdSql.Data.FirebirdClient.dll", "ICSharpCode.TextEditor.dll", "IBM.Data.DB2.dll", "IBM.Data.Informix.dll", _
                "Oracle.DataAccess.dll", "Oracle.ManagedDataAccess.dll", "Sybase.AdoNet4.AseClient.dll"}

        ElseIf (AppSettings2._resourceName = "welleVik") Then
            If (AppSettings.Version = "v3s") Then
                fileNames = {"MySql.Data.dll", "FirebirdSql.Data.FirebirdClient.dll", "ICSharpCode.TextEditor.dll", "ICSharpCode.SharpZipLib.dll", "System.Data.SQLite.DLL"}
            Else
                fileNames = {"MySql.Data.dll", "FirebirdSql.Data.FirebirdClient.dll", "ICSharpCode.TextEditor.dll", "ICSharpCode.SharpZipLib.dll", "System.Data.SQLite.DLL", _
                    "iTextSharp.dll", "MagicLocalLibrary.dll", "CookComputing.XmlRpcV2.dll", "Google.GData.Client.dll", "FlickrNet.dll"}
            End If

        ElseIf (AppSettings2._resourceName = "cyraFen") Then
            ' Array.IndexOf compares exact, case-sensitive simple names, so "System.Xml" matches
            ' but a reference named "system.xml" would not.
            Dim wanted As String() = {"Microsoft.JScript", "System.Web.Extensions", "System.Web", "System.Xml", "System.Data"}
            For Each referenced As AssemblyName In Assembly.GetExecutingAssembly.GetReferencedAssemblies
                Try
                    If (Array.IndexOf(wanted, referenced.Name) > -1) Then
                        Me.Invoke(Me._assemblyVisitor, New Object() {referenced})
                    End If
                Catch
                End Try
            Next
            ' This branch lists references of the running assembly instead of files, so it returns
            ' before the file loop.
            Exit Sub
        End If
        If (fileNames IsNot Nothing) Then
            Dim i As Integer
            For i = 0 To fileNames.Length - 1
                Try
                    ' GetAssemblyName reads the file's metadata without loading it. Invoke blocks
                    ' this thread until the node has been added, so nodes appear in list order.
                    Me.Invoke(Me._assemblyVisitor, New Object() {AssemblyName.GetAssemblyName((Application.StartupPath & "\" & fileNames(i)))})
                Catch

                End Try
            Next
        End If
    End Sub

    Private Sub AddAssemblyNode(ByVal libraryName As AssemblyName)
        Try
            Dim versionInfo As FileVersionInfo
            Dim node As TreeNode = Me.TreeView1.Nodes.Add(libraryName.Name & " v" & libraryName.Version.ToString)
            ' Trim and ToLower make the match case-insensitive, so every Case label must be
            ' written in lower case.
            Select Case libraryName.Name.Trim.ToLower
                Case "firebirdsql.data.firebirdclient"
                    node.Nodes.Add("http://www.firebirdsql.org/en/net-provider/")
                    node.Nodes.Add("http://tracker.firebirdsql.org/secure/IssueNavigator.jspa?reset=true&&pid=10003&sorter/field=issuekey&sorter/order=DESC")
                Case "mysql.data"
                    node.Nodes.Add("http://dev.mysql.com/downloads/connector/net/")
                    node.Nodes.Add("http://forums.mysql.com/list.php?38")
                    node.Nodes.Add("https://blogs.oracle.com/MySqlOnWindows/")
                Case "icsharpcode.texteditor"
                    node.Nodes.Add("http://www.icsharpcode.net/OpenSource/SD/Default.aspx")
                Case "icsharpcode.sharpziplib"
                    node.Nodes.Add("http://www.icsharpcode.net/OpenSource/SharpZipLib/Default.aspx")
                Case "magiclocallibrary"
                    node.Nodes.Add("http://www.dotnetmagic.com/")
                Case "flickrnet"
                    node.Nodes.Add("http://www.codeplex.com/Wiki/View.aspx?ProjectName=FlickrNet")
                Case "itextsharp"
                    node.Nodes.Add("http://itextsharp.sourceforge.net/")
                Case "cookcomputing.xmlrpcv2"
                    node.Nodes.Add("http://www.xml-rpc.net/")
                Case "google.gdata.client"
                    node.Nodes.Add("http://code.google.com/p/google-gdata/")
                Case "npgsql"
                    node.Nodes.Add("http://pgfoundry.org/projects/npgsql/")
                    node.Nodes.Add("http://forums.npgsql.org")
                Case "ibm.data.db2"
                    node.Nodes.Add("http://www-01.ibm.com/support/docview.wss?uid=swg27016878")
                    node.Nodes.Add("http://www.ibm.com/developerworks/forums/forum.jspa?forumID=467")
                Case "ibm.data.informix"
                    node.Nodes.Add("http://www-01.ibm.com/support/docview.wss?uid=swg27016878")
                    node.Nodes.Add("http://www.ibm.com/developerworks/forums/forum.jspa?forumID=467")
                Case "oracle.dataaccess", "oracle.manageddataaccess"
                    node.Nodes.Add("http://www.oracle.com/technetwork/topics/dotnet/whatsnew/index.html")
                    node.Nodes.Add("http://twitter.com/#!/Oracledotnet")
                    node.Nodes.Add("https://forums.oracle.com/forums/forum.jspa?forumID=146")
                Case "sybase.adonet4.aseclient"
                    node.Nodes.Add("http://downloads.sybase.com/")
                Case "system.data.sqlite"
                    node.Nodes.Add("http://system.data.sqlite.org/")
                Case "system.data.sqlserverce"
                    node.Nodes.Add("http://msdn.microsoft.com/en-us/library/hh994726(v=sql.10)")
                Case "system.data.sqlce35"
                    ' Both compact-edition entries are relabelled with one common name but keep
                    ' their own version number.
                    node.Text = "System.Data.SqlServerCe v" & libraryName.Version.ToString
                    node.Nodes.Add("http://www.microsoft.com/downloads/details.aspx?familyid=E497988A-C93A-404C-B161-3A0B323DCE24")
                Case "system.data.sqlce31"
                    node.Text = "System.Data.SqlServerCe v" & libraryName.Version.ToString
                    node.Nodes.Add("http://www.microsoft.com/downloads/details.aspx?familyid=85e0c3ce-3fa1-453a-8ce9-af6ca20946c3")
                Case "microsoft.jscript"
                    node.Nodes.Add("http://msdn.microsoft.com/library/microsoft.jscript(v=vs.100).aspx")
                Case "system.web.extensions"
                    node.Nodes.Add("http://msdn.microsoft.com/en-us/library/gg145018(v=vs.100).aspx")
                Case "system.web"
                    node.Nodes.Add("http://msdn.microsoft.com/en-us/library/gg145018(v=vs.100).aspx")
                Case "system.data"
                    node.Nodes.Add("http://msdn.microsoft.com/en-us/library/gg145028(v=vs.100).aspx")
                Case "system.xml"
                    node.Nodes.Add("http://msdn.microsoft.com/en-us/library/gg145036(v=vs.100).aspx")
            End Select
            ' Names without a CodeBase get only the name line and any links from the Select above.
            If (libraryName.CodeBase IsNot Nothing) Then
                ' CodeBase is a file URI; LocalPath turns it into a plain file system path for
                ' FileVersionInfo and Tag.
                Dim localPath As String = New Uri(libraryName.CodeBase).LocalPath
                versionInfo = FileVersionInfo.GetVersionInfo(localPath)
                If (versionInfo IsNot Nothing) Then
                    If (versionInfo.Comments.Trim <> "") Then
                        node.Nodes.Add(versionInfo.Comments)
                        If (versionInfo.FileVersion.ToString <> libraryName.Version.ToString) Then node.Text &= " (" & versionInfo.FileVersion.ToString & ")"
                    End If
                End If
                Try
                    Dim copyrightAttribute As AssemblyCopyrightAttribute = DirectCast(System.Attribute.GetCustomAttribute(Assembly.Load(libraryName.Name), GetType(AssemblyCopyrightAttribute)), AssemblyCopyrightAttribute)
                    If (copyrightAttribute IsNot Nothing) Then
                        If (copyrightAttribute.Copyright.ToString.Trim <> "") Then node.Nodes.Add(copyrightAttribute.Copyright.ToString)
                    End If
                    ' The two relabelled compact-edition entries never receive a Tag, even when
                    ' their path is known.
                    If (localPath <> "") AndAlso (libraryName.Name.Trim.ToLower <> "system.data.sqlce35") AndAlso (libraryName.Name.Trim.ToLower <> "system.data.sqlce31") Then node.Tag = localPath
                Catch
                End Try
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' EndUpdate pairs with BeginUpdate in the constructor, so nodes added by the constructor and
    ''' Load are drawn in one pass. The menu is then opened at a far off-screen point and hidden at
    ''' once, so it has been shown once without the user seeing it.
    ''' </summary>
    Private Sub frmAbout_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Me.TreeView1.EndUpdate()
        Me.ContextMenuStrip1.Show(New Point(10000, 10000))
        Me.ContextMenuStrip1.Hide()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' showControls decides whether entries are sorted under a single vendor node plus loaded
    ''' library nodes, or listed flat in fading greys. txtVersion becomes the version text that
    ''' Paint draws from Name.
    ''' </summary>
    Public Sub New(ByVal showControls As Boolean, ByVal txtVersion As String, ByVal bFreeware As Boolean, ByVal bRegistered As Boolean)
        _isFreeware = bFreeware
        _isRegistered = bRegistered

        Me.InitializeComponent()
        Me.TreeView1.BeginUpdate()
        If (showControls) Then
            Me.TreeView1.Sorted = True
            Me.TreeView1.Nodes.Add("vendor", "-= Contoso's dotNET =-")
        End If

        ' names, descriptions and pages are read with the same index, so all three arrays must
        ' stay the same length and order.
        Dim names As String() = {"Library .NET Pro", "Library .NET Free", "Capture .NET", "Database .NET", "Dictionary .NET", _
            "Convert .NET", "Vocabulary .NET", "Resource .NET"}
        Dim descriptions As String() = {"多功能一体知识管理器", "个人笔记和信息管理器", "PC工具瑞士军刀", "多个数据库管理器", "一个聪明的多语种词典+翻译", _
            "一个多用途的转换和开发人员工具", "多语言词汇的学习工具", ".NET Framework 的 Windows 资源编辑器"}
        Dim pages As String() = {"CodeLib.htm", "CodeLibFree.htm", "Capture.htm", "Database.htm", "Dictionary.htm", _
            "Convert.htm", "Elem.htm", "Resource.htm"}

        Dim i As Integer
        For i = 0 To names.Length - 1

            Dim node As New TreeNode(names(i).ToUpper & " - " & descriptions(i).ToLower)
            node.Nodes.Add("http://wellevik.com/" & pages(i))
            If Not showControls Then
                ' Grey level 20*(i+2) in each channel: i=0 gives RGB(40,40,40) and i=7 gives
                ' RGB(180,180,180), so later entries are lighter.
                node.ForeColor = Color.FromArgb((20 * (i + 2)), (20 * (i + 2)), (20 * (i + 2)))
                Me.TreeView1.Nodes.Add(node)
            Else
                Me.TreeView1.Nodes("vendor").Nodes.Add(node)
            End If
        Next

        If (showControls) Then
            ' The loader thread's Invoke needs the form's window handle.
            Me.CreateHandle()
            ' The thread starts before the form is shown, so library nodes can arrive during or
            ' after Load.
            Me._loaderThread = New Thread(AddressOf LoadLibraries)
            Me._loaderThread.Start()
        End If

        showControls = True
        ' Paint draws Name after "Version "; the ProductName suffix may be appended to it further
        ' down.
        Me.Name = txtVersion & " (Since 2003)"

        ' Window styling has two paths: with composition on, the desktop window manager frame is
        ' extended; otherwise, with drop shadow on, the corners are clipped.
        If AppSettings2._isCompositionEnabled Then

            Dim DWMENABLED As Integer = 2
            ' Sets attribute 2 to the value 2, passed as a 4-byte integer; the return value is not
            ' checked.
            Call DwmSetWindowAttribute(Me.Handle, 2, DWMENABLED, 4)

            ' A one-pixel margin on each side is extended into the client area.
            _margins.Left = 1
            _margins.Top = 1
            _margins.Right = 1
            _margins.Bottom = 1
            Call DwmExtendFrameIntoClientArea(Me.Handle, _margins)

        ElseIf AppSettings2._dropShadowEnabled Then

            ' The clipping region is applied only at 96 DPI; at any other DPI the window stays
            ' rectangular.
            Dim g As Graphics = Graphics.FromHwnd(Me.Handle)
            If g.DpiX = 96.0! AndAlso g.DpiY = 96.0! Then
                Dim gp As New GraphicsPath()
                With gp
                    ' The eight lines trace the outline with cut corners: two pixels at the top
                    ' corners, three or four at the bottom. The outline uses the size at
                    ' construction time, so a later resize does not reshape it.
                    .AddLine(2, 0, Me.Width - 3, 0)
                    .AddLine(Me.Width - 3, 0, Me.Width - 1, 2)
                    .AddLine(Me.Width - 1, 2, Me.Width - 1, Me.Height - 4)
                    .AddLine(Me.Width - 1, Me.Height - 4, Me.Width - 4, Me.Height)
                    .AddLine(Me.Width - 4, Me.Height, 2, Me.Height)
                    .AddLine(2, Me.Height, 0, Me.Height - 3)
                    .AddLine(0, Me.Height - 3, 0, 2)
                    .AddLine(0, 2, 2, 0)
                End With
                Me.Region = New Region(gp)
                gp.Dispose()
            End If
            g.Dispose()
        End If

        ' Split drops the delimiter, so " (" is added back. Example: "Tool (Beta)" sets Text to
        ' "Tool" and appends " (Beta)" to Name; anything after a second " (" is dropped.
        Dim parts As String() = Split(Application.ProductName, " (")
        Me.Text = parts(0)
        If (parts.Length > 1) Then
            Me.Name &= " (" & parts(1)
        End If

        ' The form and its context menu share one 8.25-point font built from the configured menu
        ' font name.
        Me.Font = New Font(AppSettings2._menuFontName, 8.25!, FontStyle.Regular, GraphicsUnit.Point, 0)
        Me.ContextMenuStrip1.Font = Me.Font
    End Sub

#Region " Event Handlers "

    ''' <summary>
    ''' Read whenever the window handle is created, which includes the explicit CreateHandle call in
    ''' the constructor. The extra class-style bit is added only when composition is off and drop
    ''' shadow is on.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        <SecurityPermission(SecurityAction.LinkDemand, Flags:=SecurityPermissionFlag.UnmanagedCode)> Get
            Dim cp As CreateParams = MyBase.CreateParams
            If (Not AppSettings2._isCompositionEnabled) AndAlso (AppSettings2._dropShadowEnabled) Then cp.ClassStyle = (cp.ClassStyle Or 131072)
            Return cp
        End Get
    End Property

    Private Sub frmAbout_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Aborts the loader so it cannot Invoke into a form that is closing; then it sets
        ' _isClosing and restarts the timer so the fade-out begins.
        If (Me._loaderThread IsNot Nothing) AndAlso Me._loaderThread.IsAlive Then Me._loaderThread.Abort()
        _isClosing = True
        UpdateTimer.Start()
    End Sub

    Private Sub frmAbout_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Pumps messages so UpdateTimer ticks keep lowering opacity. From 0.9 that takes six ticks
        ' of 0.1 to reach 0.3; if opacity is already at or below 0.3 the loop does not run.
        Do While (Me.Opacity > 0.3)
            Application.DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' Clicking the form surface and the Close menu item both close the form, which triggers the
    ''' fade-out.
    ''' </summary>
    Private Sub frmAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseMenuItem.Click, Me.Click
        Me.Close()
    End Sub

    Private Sub frmAbout_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If (e.KeyCode = Keys.Escape) Then Me.Close()
    End Sub

#End Region

    ''' <summary>
    ''' Steps opacity by 0.1 per tick: fading in stops at 0.9 or above, fading out stops at 0.1 or
    ''' below.
    ''' </summary>
    Private Sub UpdateTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles UpdateTimer.Tick
        If (Not Me._isClosing) Then
            Me.Opacity += 0.1
            If (Me.Opacity >= 0.9) Then UpdateTimer.Stop()
        Else
            Me.Opacity -= 0.1
            If (Me.Opacity <= 0.1) Then UpdateTimer.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Starts the fade-in and adds fixed entries that depend on resource name and
    ''' AppSettings.Version. Any exception is swallowed, so entries added before it remain.
    ''' </summary>
    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Application.DoEvents()
        UpdateTimer.Start()

        Try
            Dim node As TreeNode
            If AppSettings2._resourceName = "welleVik" Then
                ' By version: "v2f" adds nothing; "v3s" adds the player and MagicLocalLibrary;
                ' "v2" adds the player, three tools and the PDF converter; any other version adds
                ' the player and three tools.
                If AppSettings.Version <> "v2f" Then
                    node = TreeView1.Nodes.Add("OSFLV Player (player.swf)")
                    node.Nodes.Add("http://www.osflv.com/")
                    If AppSettings.Version <> "v3s" Then
                        node = Me.TreeView1.Nodes.Add("WinRAR (UnRAR.dll)")
                        node.Nodes.Add("http://www.rarlab.com/")
                        node = Me.TreeView1.Nodes.Add("Artistic Style (astyle.exe)")
                        node.Nodes.Add("http://sourceforge.net/projects/astyle/")
                        node = Me.TreeView1.Nodes.Add("HTML Tidy (tidy.exe)")
                        node.Nodes.Add("http://tidy.sourceforge.net/")
                    End If
                    If (AppSettings.Version = "v2") Then
                        node = Me.TreeView1.Nodes.Add("PDFtoHTML (pdftomshtml.exe)")
                        node.Nodes.Add("http://pdftomshtml.sourceforge.net/")
                    ElseIf (AppSettings.Version = "v3s") Then
                        node = Me.TreeView1.Nodes.Add("MagicLocalLibrary v1.7.4.0")
                        node.Nodes.Add("http://www.dotnetmagic.com/")
                    End If
                End If
            ElseIf AppSettings2._resourceName = "zenbeVio" Then
                ' One version, read from System.Data.dll in the runtime directory, is shown for
                ' all three provider entries.
                Dim dataAssembly As AssemblyName = AssemblyName.GetAssemblyName((RuntimeEnvironment.GetRuntimeDirectory & "\System.Data.dll"))
                node = Me.TreeView1.Nodes.Add("System.Data.SqlClient v" & dataAssembly.Version.ToString)
                node.Nodes.Add("© Microsoft Corporation. All rights reserved.")
                node.Nodes.Add("http://msdn.microsoft.com/en-us/library/system.data.sqlclient.aspx")
                node = Me.TreeView1.Nodes.Add("System.Data.OleDb v" & dataAssembly.Version.ToString)
                node.Nodes.Add("© Microsoft Corporation. All rights reserved.")
                node.Nodes.Add("http://msdn.microsoft.com/en-us/library/system.data.oledb.aspx")
                node = Me.TreeView1.Nodes.Add("System.Data.Odbc v" & dataAssembly.Version.ToString)
                node.Nodes.Add("© Microsoft Corporation. All rights reserved.")
                node.Nodes.Add("http://msdn.microsoft.com/en-us/library/system.data.odbc.aspx")
            ElseIf AppSettings2._resourceName = "cyraFen" Then
                node = Me.TreeView1.Nodes.Add("Online Language Translations")
                node.Nodes.Add("Google (http://translate.google.com)")
                node.Nodes.Add("Bing (http://www.bing.com/translator)")
                node.Nodes.Add("Excite (http://www.excite.co.jp/world)")
                node.Nodes.Add("Yandex (http://translate.yandex.ru)")
                node = Me.TreeView1.Nodes.Add("ICSharpCode.TextEditor v3.2.1")
                node.Nodes.Add("http://www.icsharpcode.net/OpenSource/SD/Default.aspx")
                node.Nodes.Add("© 2000-2011 AlphaSierraPapa.")
                node = Me.TreeView1.Nodes.Add("ICSharpCode.NRefactory v4.3.0")
                node.Nodes.Add("http://www.icsharpcode.net/OpenSource/SD/Default.aspx")
                node.Nodes.Add("© 2000-2012 AlphaSierraPapa.")
                node = Me.TreeView1.Nodes.Add("System.Json v4.0.0.0")
                node.Nodes.Add("http://msdn.microsoft.com/en-us/library/system.json(v=vs.95).aspx")
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The header is the strip above TreeView1, its height being the form height minus the tree
    ''' height; everything below is painted into that strip.
    ''' </summary>
    Private Sub frmAbout_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
        Dim rect As New RectangleF(0.0!, 0.0!, Me.Width, Me.Height - Me.TreeView1.Height)
        Using backBrush As New LinearGradientBrush(rect, Color.DimGray, Color.White, LinearGradientMode.Vertical)
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
            e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
            ' Grows the rectangle by one pixel on every side so the fill leaves no unpainted edge;
            ' the symbol brush below also uses this enlarged rectangle.
            rect.Inflate(1.0!, 1.0!)

            'fill background
            e.Graphics.FillRectangle(backBrush, rect)
        End Using
        ' draw the @ symbol
        Using symbolBrush As New LinearGradientBrush(rect, Color.DarkGray, Color.White, LinearGradientMode.Vertical)
            Using symbolFont As New Font(AppSettings2._menuFontName, 90, FontStyle.Bold)
                ' Drawn at a negative offset, so the 90-point symbol is partly cut off at the top
                ' left.
                e.Graphics.DrawString("@", symbolFont, symbolBrush, -15, -28)
            End Using
        End Using

        Dim format As New StringFormat()
        ' If the preferred family is not installed, the Font falls back and its Name differs, so
        ' the menu font is used instead, in bold where available.
        Dim preferredFamily As String = "Orange LET"
        Dim titleSize As Integer = 30
        Dim lastStep As Integer = -1
        Dim titleFont As Font = Nothing
        ' Fits the title width by steps of 2 points, growing while it fits with room to spare and
        ' shrinking while it is too wide, then stopping at the last size that fitted. Example with
        ' a 400-pixel form: 30pt measures 300, so it grows; 32pt and 34pt still fit, 36pt measures
        ' 395, and 395 + 10 is over 400, so it steps back to 34pt and exits.
        Do
            If titleFont IsNot Nothing Then titleFont.Dispose()
            titleFont = New Font(preferredFamily, titleSize, FontStyle.Bold)
            If titleFont.Name <> preferredFamily Then
                titleFont.Dispose()
                titleFont = New Font(AppSettings2._menuFontName, titleSize, CType(IIf(AppSettings2._menuFont.FontFamily.IsStyleAvailable(FontStyle.Bold), FontStyle.Bold, FontStyle.Regular), FontStyle))
            End If
            If (CInt(e.Graphics.MeasureString(MyBase.Text, titleFont).Width) + 10 <= Me.Width) Then
                ' After shrinking (lastStep 0), the first size that fits ends the search.
                If ((lastStep <> -1) AndAlso (lastStep <> 1)) Then
                    Exit Do
                End If
                ' Already within 10 pixels of the form width counts as a tight fit, so growing
                ' stops.
                If (CInt(e.Graphics.MeasureString(MyBase.Text, titleFont).Width) >= (Me.Width - 10)) Then
                    Exit Do
                End If
                titleSize += 2
                If (lastStep = 0) Then
                    Dim stepped As New Font(titleFont.Name, titleSize, CType(IIf(titleFont.FontFamily.IsStyleAvailable(FontStyle.Bold), FontStyle.Bold, FontStyle.Regular), FontStyle))
                    titleFont.Dispose()
                    titleFont = stepped
                    Exit Do
                End If
                lastStep = 1
            Else
                titleSize -= 2
                ' If the previous step grew the font, the size just below was measured as fitting,
                ' so that font is rebuilt and used.
                If (lastStep = 1) Then
                    Dim stepped As New Font(titleFont.Name, titleSize, CType(IIf(titleFont.FontFamily.IsStyleAvailable(FontStyle.Bold), FontStyle.Bold, FontStyle.Regular), FontStyle))
                    titleFont.Dispose()
                    titleFont = stepped
                    Exit Do
                End If
                lastStep = 0
            End If
        Loop
        'draw the app name
        rect = New RectangleF(0.0!, 0.0!, Me.Width - 6, Me.Height - Me.TreeView1.Height - 2)
        format.Alignment = StringAlignment.Center
        format.LineAlignment = StringAlignment.Center
        ' The black copy sits one pixel right and one pixel down from the white one, giving a drop
        ' shadow; both are lifted about 10 pixels above centre.
        e.Graphics.DrawString(MyBase.Text, titleFont, Brushes.Black, New RectangleF((rect.X + 1.0!), (rect.Y - 10), rect.Width, rect.Height), format)
        e.Graphics.DrawString(MyBase.Text, titleFont, Brushes.White, New RectangleF(rect.X, (rect.Y - 11), rect.Width, rect.Height), format)
        titleFont.Dispose()
        format.Alignment = StringAlignment.Far
        format.LineAlignment = StringAlignment.Near
        Dim editionFont As New Font(AppSettings2._menuFontName, 12, CType(IIf(AppSettings2._menuFont.FontFamily.IsStyleAvailable(FontStyle.Italic), FontStyle.Italic, FontStyle.Regular), FontStyle))
        Try
            ' Freeware shows "Plus" when licensed and "Free" otherwise; all other builds show
            ' "Professional". Example: freeware, unlicensed, version "v3" gives "Free Edition v3".
            Dim editionText As String = String.Concat(CType(IIf(Me._isFreeware, CType(IIf(LicenseManager.IsLicensed, "Plus", "Free"), String), "Professional"), String), " Edition ", AppSettings.Version)
            e.Graphics.DrawString(editionText, editionFont, Brushes.Black, New RectangleF(rect.X + 1.0!, rect.Y + 1.0!, rect.Width, rect.Height), format)
            e.Graphics.DrawString(editionText, editionFont, Brushes.Gold, rect, format)
        Finally
            If (editionFont IsNot Nothing) Then editionFont.Dispose()
        End Try
        format.Alignment = StringAlignment.Far
        format.LineAlignment = StringAlignment.Far
        Dim lineText As String = "汉化:译者(QQ-000000000)  台湾还开发:(" & Me._homeUrl & ")"
        ' Label1 is sized to the measured text and moved over the bottom-right line, so clicking
        ' that text opens the home page.
        Label1.Width = CInt(e.Graphics.MeasureString(lineText, AppSettings2._menuFont).Width)
        e.Graphics.DrawString(lineText, Me.Font, Brushes.DimGray, rect, format)
        Label1.Location = New Point(CInt(rect.Right - Label1.Width), CInt(rect.Bottom - 16))

        'draw the version
        rect.Height -= 16
        ' Height was cut by 16, and with far line alignment each following line lands 16 pixels
        ' higher.
        e.Graphics.DrawString(String.Format("Version {0}", MyBase.Name), Me.Font, Brushes.Brown, rect, format)

        'draw the key/reg status
        rect.Height -= 16
        ' The titleFont variable is reused for the bold licence line after the title font has been
        ' disposed.
        titleFont = New Font(AppSettings2._menuFontName, AppSettings2._menuFont.Size, CType(IIf(AppSettings2._menuFont.FontFamily.IsStyleAvailable(FontStyle.Bold), FontStyle.Bold, FontStyle.Regular), FontStyle))
        lineText = "  准许 "
        If Not Me._isFreeware Then
            ' Val reads the leading number of the count: "1" gives "(1 license)", "250" gives
            ' "(250+ licenses)", and a non-numeric count gives 0, so it gets no plus and no "s".
            If (String.IsNullOrEmpty(Me.UserInfo(1))) Then
                lineText = (lineText & CType(IIf(Me._isRegistered, Me.UserInfo(0), "未注册 ！"), String) & "  ")
            Else
                lineText = lineText & CType(IIf(Me._isRegistered, Me.UserInfo(0) & " (" & Me.UserInfo(1) & CStr(IIf(Val(Me.UserInfo(1)) >= 200, "+", "")) & " license" & CStr(IIf(Val(Me.UserInfo(1)) > 1, "s", "")) & ")", "未注册 ！"), String) & "  "
            End If
        Else
            ' Freeware reads the stored licence code with GetSetting and activates it on every
            ' paint; an empty licensee name falls back to a fixed phrase.
            LicenseManager.ActivateLicense(GetSetting(AppSettings2._resourceName, "设置", "LicenseCode", ""))
            lineText = lineText & CType(IIf(LicenseManager.LicenseeName = "", "非商业和个人使用", LicenseManager.LicenseeName), String) & "  "
        End If
        ' The extra 8 pixels make room for the arrow box at the label's right edge.
        Label2.Width = CInt(e.Graphics.MeasureString(lineText, titleFont).Width) + 8
        Label2.Location = New Point(CInt(rect.Right - Label2.Width), CInt(rect.Bottom - 16))
        ' The narrower rectangle keeps the text clear of the right arrow box; the width is
        ' restored after drawing.
        rect.Width -= 7
        ' Blue when registered or a licensee is set, green otherwise.
        e.Graphics.DrawString(lineText, titleFont, CType(IIf(Me._isRegistered OrElse (LicenseManager.LicenseeName <> ""), Brushes.RoyalBlue, Brushes.SeaGreen), Brush), rect, format)
        titleFont.Dispose()
        rect.Width += 7
        e.Graphics.SmoothingMode = SmoothingMode.Default
        ' Two 8 by 15 boxes frame Label2, one at its right edge and one just left of it. Each
        ' holds a white arrow drawn one pixel below a dark grey arrow, giving an embossed look.
        e.Graphics.DrawRectangle(Pens.Silver, (Me.Label2.Location.X + Me.Label2.Width - 8), Me.Label2.Location.Y - 1, 8, 15)
        e.Graphics.FillPolygon(Brushes.White, _
            Me.DownArrowPoints((Me.Label2.Location.X + Me.Label2.Width - 7), (Me.Label2.Location.Y + 6)))
        e.Graphics.FillPolygon(Brushes.DarkGray, Me.DownArrowPoints((Me.Label2.Location.X + Me.Label2.Width - 7), (Me.Label2.Location.Y + 5)))

        e.Graphics.DrawRectangle(Pens.Silver, (Me.Label2.Location.X - 1), Me.Label2.Location.Y - 1, 8, 15)
        e.Graphics.FillPolygon(Brushes.White, Me.DownArrowPoints(Me.Label2.Location.X, (Me.Label2.Location.Y + 6)))
        e.Graphics.FillPolygon(Brushes.DarkGray, Me.DownArrowPoints(Me.Label2.Location.X, (Me.Label2.Location.Y + 5)))
        format.Dispose()
    End Sub

    ''' <summary>
    ''' The small downward arrow drawn in a box at each end of the licence line, with its top left
    ''' corner at (x, y).
    ''' </summary>
    Private Function DownArrowPoints(ByVal x As Integer, ByVal y As Integer) As Point()
        ' Example: x=10, y=5 gives (11,5), (16,5) and (13,8), a triangle five pixels wide and
        ' three tall.
        Return New Point() {New Point(x + 1, y), New Point(x + 6, y), New Point(x + 3, y + 3)}
    End Function

    Private Sub Label2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Label2.Click
        ' Item Tags 0 and 1 are what LicenseMenuItem_Click dispatches on; the captions differ
        ' between freeware and other builds.
        If (Me._licenseMenu Is Nothing) Then
            Me._licenseMenu = New ContextMenuStrip
            Me._licenseMenu.Font = AppSettings2._menuFont
            Me._licenseMenu.Opacity = 0.9
            Me._licenseMenu.ShowImageMargin = False
            If Not Me._isFreeware Then
                Me._licenseMenu.ShowImageMargin = False
                Me._licenseMenu.Items.Add("Purchase", Nothing, AddressOf Me.LicenseMenuItem_Click).Tag = 0
                Me._licenseMenu.Items.Add("Feedback", Nothing, AddressOf Me.LicenseMenuItem_Click).Tag = 1
            Else
                Me._licenseMenu.Items.Add("个人使用", Nothing, AddressOf Me.LicenseMenuItem_Click).Tag = 0
                Me._licenseMenu.Items.Add("商业使用", Nothing, AddressOf Me.LicenseMenuItem_Click).Tag = 1
            End If
        End If
        ' Opens below the label at the cursor's x, then shifts left by half the menu width so it
        ' centres on the cursor; a 100-pixel menu moves 50 pixels.
        Me._licenseMenu.Show(Me.Label2, Me.Label2.PointToClient(Cursor.Position).X, Me.Label2.Height)
        Me._licenseMenu.Left = CInt(Me._licenseMenu.Left - Me._licenseMenu.Width / 2)
    End Sub

    ''' <summary>
    ''' In freeware builds, Tag 0 offers to clear an existing licence and Tag 1 prompts for one. A
    ''' declined prompt exits without repainting; otherwise Invalidate refreshes the edition and
    ''' licence lines. In other builds, Tag 1 opens a donate page and Tag 0 a purchase page, chosen
    ''' by resource name; any other resource name opens nothing.
    ''' </summary>
    Private Sub LicenseMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim itemTag As Integer = CInt(DirectCast(sender, ToolStripMenuItem).Tag)
            If (Me._isFreeware) Then
                If (itemTag = 0) Then
                    If LicenseManager.IsLicensed Then
                        If (MessageBox.Show("确实要更改许可证类型吗?", Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes) Then
                            LicenseManager.ClearLicense()
                        End If
                    End If
                ElseIf Not LicenseManager.PromptForLicense Then
                    Exit Sub
                End If
                Me.Invalidate()
            ElseIf (itemTag <> 0) Then
                Select Case AppSettings2._resourceName
                    Case "welleVik"
                        Process.Start((Me._homeUrl & "Donate.htm?d=1"))
                    Case "dortaNex"
                        Process.Start((Me._homeUrl & "Donate.htm?d=3"))
                End Select
            Else
                Select Case AppSettings2._resourceName
                    Case "welleVik"
                        Process.Start((Me._homeUrl & "Manual/Purchase.htm"))
                    Case "dortaNex"
                        Process.Start((Me._homeUrl & "Purchase.htm"))
                End Select
            End If
            Application.DoEvents()
        Catch ex As Exception
            MessageBox.Show(ex.Message, MyBase.Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End Try
    End Sub

    Private Sub Label1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Label1.Click
        Try
            Process.Start(Me._homeUrl)
            Application.DoEvents()
        Catch ex As Exception
            MessageBox.Show(ex.Message, MyBase.Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End Try
    End Sub

    Private Sub ContextMenuStrip1_Opened(ByVal sender As Object, ByVal e As EventArgs) Handles ContextMenuStrip1.Opened
        Me.ContextMenuStrip1.BringToFront()
    End Sub

    Private Sub ContextMenuStrip1_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening
        ' With no selected node the previous visibility and caption stay as they were.
        If (Me.TreeView1.SelectedNode IsNot Nothing) Then
            ' The check is case-insensitive, so only link nodes offer Open, captioned with the
            ' node text in backquotes.
            If Not Me.TreeView1.SelectedNode.Text.ToLower.StartsWith("http") Then
                Me.tsmiOpen.Visible = False
                Me.tsmiOpen.Text = "打开"
            Else
                Me.tsmiOpen.Visible = True
                Me.tsmiOpen.Text = "Open `" & Me.TreeView1.SelectedNode.Text & "`"
            End If
        End If
    End Sub

    Private Sub TreeView1_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TreeView1.MouseClick
        ' A right click selects the node under the pointer so the context menu acts on it; a click
        ' on empty space keeps the earlier selection.
        If (e.Button = MouseButtons.Right) Then
            Dim nodeAt As TreeNode = Me.TreeView1.GetNodeAt(e.X, e.Y)
            If (nodeAt IsNot Nothing) Then Me.TreeView1.SelectedNode = nodeAt
        End If
    End Sub

    Private Sub tsmiOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmiOpen.Click
        Try
            ' Process.Start hands the node text to the shell, which opens links in the default
            ' browser; any failure is shown in a message box.
            Process.Start(Me.TreeView1.SelectedNode.Text)
        Catch ex As Exception
            MessageBox.Show(ex.Message, MyBase.Text, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

    Private Sub tsmiCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmiCopy.Click
        Try
            ' Copies the text of any selected node, links and plain lines alike.
            Clipboard.SetDataObject(Me.TreeView1.SelectedNode.Text)
        Catch ex As Exception
            MessageBox.Show(ex.Message, MyBase.Text, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

End Class
