Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Resources
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Xml

''' <summary>
''' Hosts a resource editor window that opens .resources, .resX and XML-described resource files
''' into a ResourceDocument shown in PropertyGrid1, and lets the user add, edit, delete, export and
''' translate entries before writing them back as binary or ResX by file extension. LoadFile and
''' SaveFile are the centre: opening clears the old document, picks a reader by extension and
''' rebuilds the grid, while every save goes through WriteFile and then AddMRU. Grid selection
''' drives the editing pane: PropertyGrid1_SelectedGridItemChanged fills previews or text fields,
''' records _currentValue and disables comboBoxAdd, which btnSave_Click reads as update mode.
''' Settings live in the registry while running; the constructor copies them in from the XML
''' settings file, frmMain_Closing copies them back, and frmMain_Closed deletes the registry tree.
''' Toolbar buttons are addressed by position, so the order built in frmMain_Load is shared with
''' ClearDocument, LoadFile and UpdateToolbarState.
''' </summary>
Public Class frmMain

#Region " 全局变量 "

    ' 设置文档中的节名称
    Private _settingSections() As String = {"设置"}

    Private _undoList As ArrayList = New ArrayList()

    ' 最近使用的文件所在的注册表项
    Private _mruKeyPath As String = "Software\VB and VBA Program Settings\" & AppSettings2._resourceName & "\设置"

    ''' <summary>
    ''' Search box added to the toolbar in frmMain_Load; its drop-down collects each distinct
    ''' trimmed text entered with Enter, and AutoComplete appends from that history.
    ''' </summary>
    Private WithEvents cbSearch As ToolStripComboBox = New ToolStripComboBox()

    ''' <summary>
    ''' Split button whose main part shows the open dialog and whose drop-down holds the recent-file
    ''' items; LoadMruList and AddMRU clear and rebuild that drop-down so its order matches MRU1,
    ''' MRU2 and so on.
    ''' </summary>
    Private _openButton As ToolStripSplitButton = New ToolStripSplitButton("打开")

    ''' <summary>
    ''' Drives the fade-in started at the end of frmMain_Load; _fadeTimer_Tick disposes it and sets
    ''' the field to Nothing once the form is opaque, so it can't be restarted afterwards.
    ''' </summary>
    Private _fadeTimer As System.Windows.Forms.Timer = New System.Windows.Forms.Timer()

    ''' <summary>
    ''' Display names paired by position with _languageCodes: entry i of one belongs with entry i of
    ''' the other, so both arrays must keep the same length and order. frmMain_Load builds
    ''' LanguageItem entries from the pairs and maps a saved code to its name through the shared
    ''' index.
    ''' </summary>
    Friend _languageNames() As String = {"English", "Afrikaans", "Albanian", "Arabic", "Belarusian", "Bulgarian", "Catalan",
        "Chinese-simp", "Chinese-trad", "Croatian", "Czech", "Danish", "Dutch", "Estonian", "Filipino", "Finnish",
        "French", "Galician", "German", "Greek", "Haitian Creole", "Hebrew", "Hindi", "Hungarian", "Icelandic",
        "Indonesian", "Irish", "Italian", "Japanese", "Korean", "Latvian", "Lithuanian", "Macedonian", "Malay",
        "Maltese", "Norwegian", "Persian", "Polish", "Portuguese", "Romanian", "Russian", "Serbian", "Slovak",
        "Slovenian", "Spanish", "Swahili", "Swedish", "Thai", "Turkish", "Ukrainian", "Vietnamese", "Welsh",
        "Yiddish", "Bengali", "Telugu", "Tamil", "Gujarati", "Kannada", "Armenian", "Azerbaijani", "Basque",
        "Georgian", "Urdu", "Latin", "Esperanto"}

    ''' <summary>
    ''' Codes sent in translation requests and stored as the SrcLang and DescLang settings; for
    ''' example index 7 pairs "zh-CN" with "Chinese-simp".
    ''' </summary>
    Friend _languageCodes() As String = {"en", "af", "sq", "ar", "be", "bg", "ca",
        "zh-CN", "zh-TW", "hr", "cs", "da", "nl", "et", "tl", "fi",
        "fr", "gl", "de", "el", "ht", "iw", "hi", "hu", "is",
        "id", "ga", "it", "ja", "ko", "lv", "lt", "mk", "ms",
        "mt", "no", "fa", "pl", "pt", "ro", "ru", "sr", "sk",
        "sl", "es", "sw", "sv", "th", "tr", "uk", "vi", "cy",
        "yi", "bn", "te", "ta", "gu", "kn", "hy", "az", "eu",
        "ka", "ur", "la", "eo"}

    ''' <summary>
    ''' Frame margins for DwmExtendFrameIntoClientArea in ApplyTheme; all four are set to -1 there,
    ''' which the desktop window manager treats as extending the frame over the whole client area.
    ''' </summary>
    Private _margins As NativeHelpers.Margins = New NativeHelpers.Margins()

    ''' <summary>
    ''' Last status text copied into the status bar tooltip; UpdateToolbarState compares against it
    ''' so the tooltip is reset only when StatusBarPanel1's text changes, not on every idle pass.
    ''' </summary>
    Private _lastStatus As String = ""

    ''' <summary>
    ''' Top of PropertyGrid1's item tree, set by FindRootGridItem. Its children are category rows
    ''' and theirs are resource rows, the two levels that search, go-to and reselection code index
    ''' into; it is Nothing when the grid has no selection.
    ''' </summary>
    Private _rootGridItem As GridItem = Nothing

    ''' <summary>
    ''' Path the document was loaded from or last saved to; an empty string means no file yet, which
    ''' makes SaveFile ask for a name, and its extension decides the writer in WriteFile.
    ''' </summary>
    Private _fileName As String
    ''' <summary>
    ''' Extension recorded by the last open: ".resx" or ".resources" for those readers, or the
    ''' root's Extension attribute for XML input, where LoadFile uses it to build the save name.
    ''' </summary>
    Private _extension As String
    ''' <summary>
    ''' The open resource collection, or Nothing after ClearDocument; toolbar state, undo and redo,
    ''' export and the grid handlers all read it.
    ''' </summary>
    Private _document As ResourceDocument
    ''' <summary>
    ''' Shared preview control created and placed on Panel1 in frmMain_Load; it must exist before
    ''' ClearDocument runs because that clears its image.
    ''' </summary>
    Public Shared PreviewBox As PictureBoxEx
    ''' <summary>
    ''' Sorter attached to lvImageList; a column header click changes its SortColumn before the list
    ''' re-sorts.
    ''' </summary>
    Private _sorter As AppSettings2.ListViewItemSorter
    ''' <summary>
    ''' Image list being edited in the image list dialog, recreated on each double-click of
    ''' lvImageList.
    ''' </summary>
    Private _editImages As ImageList
    ''' <summary>
    ''' Value of the last selected or edited grid row, set by grid selection and
    ''' PropertyValueChanged; btnSave_Click passes it to AddResource for types with no text or file
    ''' input and stores it as the Tag of a new image stream list item.
    ''' </summary>
    Private _currentValue As Object

#End Region

    ''' <summary>
    ''' Reads embedded bitmaps from the assembly's "Images" resource set for GetBitmapResource.
    ''' </summary>
    Private Shared resourceMan As ResourceManager = New _
        ResourceManager("Images", Assembly.GetExecutingAssembly())

    ''' <summary>
    ''' Matches each run of one or more characters that can't appear in a file name, so ExportImage
    ''' turns a resource name such as "a::b?c" into "a_b_c": the two colons form one run and become
    ''' a single underscore.
    ''' </summary>
    Friend Shared InvalidNameChars As New Regex("([\&\^\`\[\]\!\#\\\/\:\*\?\|\>\<\""]+)", RegexOptions.IgnoreCase Or RegexOptions.Compiled)

    ''' <summary>
    ''' Checks the runtime, repairs and loads settings, picks the UI font and fills the dialog
    ''' filters before theming. Several early exits use End, which stops the process at once, so no
    ''' form appears when the runtime or calendar check fails.
    ''' </summary>
    Public Sub New()

        ' 检查当前正在使用的 .NET Framework 版本
        If AppSettings.Version = "v4" AndAlso Environment.Version.Major < 4 Then

            ' A v4 build on a runtime whose major version is below 4 can't run; the user is
            ' offered the download page and the program ends whichever button is pressed.
            If MessageBox.Show(Application.ProductName & " " & _
                AppSettings.Version & " requires .NET Framework 4.0 " _
                & "or higher to be installed." _
                & vbCrLf _
                & "Would you like to download from the Microsoft Web site (http://www.microsoft.com).", _
                Application.ProductName, MessageBoxButtons.YesNo) = DialogResult.Yes Then

                Process.Start("http://www.microsoft.com/downloads/en/details.aspx?FamilyID=0A391ABD-25C1-4FC0-919F-B21F31AB88B7")

            End If
            Application.Exit()
            End

        ElseIf AppSettings.Version = "v2" _
            AndAlso Environment.Version.Major >= 4 Then
            ' The v2 build is refused on runtime 4 or later in the same way as the check above.
            If MessageBox.Show(Application.ProductName & " " & AppSettings.Version & " requires .NET Framework 2.0 or 3.5 " _
                & "to be installed." _
                & vbCrLf _
                & "Would you like to download from the Microsoft Web site (http://www.microsoft.com).", _
                Application.ProductName, MessageBoxButtons.YesNo) = DialogResult.Yes Then

                Process.Start("http://www.microsoft.com/downloads/details.aspx?FamilyID=ab99342f-5d1a-413d-8319-81da479ab0d7&DisplayLang=en")

            End If
            Application.Exit()
            End

        End If

        ' A TwoDigitYearMax below 1000 is treated as unusable regional settings: the user is told,
        ' the regional settings panel is opened and the program ends.
        If CultureInfo.CurrentCulture.Calendar.TwoDigitYearMax < 1000 Then

            MessageBox.Show(Application.ProductName & " 无法确定您的时区." _
                & vbCrLf & "检查您的时区设置，您应该使用控制面板中的区域设置图标", _
                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' A failure to start the control panel is ignored because the program ends next
            ' regardless.
            Try
                ' 打开控制面板中的区域设置
                Process.Start("intl.cpl")
                Application.DoEvents()
            Catch
            End Try
            End

        End If

        ' 验证设置文档的有效性
        Do
            ' Loads the XML settings file and copies each attribute of the first matching section
            ' element into the registry through SaveSetting, so the rest of the program reads
            ' settings with GetSetting. Attribute names carry a one-character prefix that
            ' Substring(1) strips: an attribute ZWidth becomes the registry value Width, the
            ' reverse of what frmMain_Closing writes.
            Try
                AppSettings2._settingsXml.Load(AppSettings2._configFilePath)
                For Each section As String In _settingSections
                    ' The XPath is absolute from the document root, the root element named after
                    ' the resource name and the section below it; when the section element is
                    ' absent Count is 0 and nothing is copied.
                    AppSettings2._settingsXmlNodes = AppSettings2._settingsXml.DocumentElement.SelectNodes("/" & AppSettings2._resourceName & "/" & section)
                    If AppSettings2._settingsXmlNodes.Count > 0 Then
                        For Each attribute As XmlAttribute In AppSettings2._settingsXmlNodes(0).Attributes
                            If AppSettings2._settingsXmlNodes(0).Attributes(attribute.Name) IsNot Nothing Then
                                SaveSetting(AppSettings2._resourceName, section, attribute.Name.Substring(1), AppSettings2._settingsXmlNodes(0).Attributes(attribute.Name).Value)
                            End If
                        Next
                    End If
                Next
            Catch
                ' Any load or copy error lands here: the file is deleted, an empty document
                ' holding only the root element is written, and Continue Do repeats the load,
                ' which then finds no section and leaves through Exit Do. A failure to delete or
                ' to write ends the program after showing the error.
                Try
                    ' 删除可能已损坏的 XML 设置文件
                    If File.Exists(AppSettings2._configFilePath) Then File.Delete(AppSettings2._configFilePath)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End Try
                Try

                    ' 创建一个新的空白设置 XML 文档
                    Using textWriter As New XmlTextWriter(AppSettings2._configFilePath, System.Text.Encoding.UTF8)
                        With textWriter
                            .WriteStartDocument()
                            .WriteStartElement(AppSettings2._resourceName)
                            .WriteEndElement()
                            .WriteEndDocument()
                        End With
                    End Using

                    Continue Do

                Catch ex As Exception
                    MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End Try
            End Try

            ' Reached only after a load pass that raised no exception.
            Exit Do

        Loop

#Region " 选择界面字体 "

        ' Font substitutes another family when the requested one isn't installed, so comparing
        ' Name with the requested name shows whether it exists; Bold is checked too because
        ' imgButton uses a bold font of the same family.
        AppSettings2._menuFontName = "Segoe UI"
        AppSettings2._menuFont = New Font(AppSettings2._menuFontName, 8.25F)
        If AppSettings2._menuFont.Name = AppSettings2._menuFontName AndAlso AppSettings2._menuFont.FontFamily.IsStyleAvailable(FontStyle.Bold) Then GoTo FontFound

        ' Arial is tried second under the same two tests.
        AppSettings2._menuFontName = "Arial"
        AppSettings2._menuFont = New Font(AppSettings2._menuFontName, 8.25F)
        If AppSettings2._menuFont.Name = AppSettings2._menuFontName AndAlso AppSettings2._menuFont.FontFamily.IsStyleAvailable(FontStyle.Bold) Then GoTo FontFound

        ' 如果没有找到备用字体，则使用默认字体。
        AppSettings2._menuFontName = AppSettings2._menuFont.Name

' Both font tests jump here on success. When neither family passes, the name is taken from the
' Font last created, which is whatever family it fell back to, and that Font stays in use.
FontFound:

#End Region

        Const DEFAULT_LIST_SEPARATOR As String = "|"

        AppSettings2._wildcard = DEFAULT_LIST_SEPARATOR

        InitializeComponent()

        ' The stored license code is activated before InitializeComponent's controls are used;
        ' UpdateTitle and comboBoxAdd_SelectedIndexChanged later ask LicenseManager.IsLicensed.
        Dim LicenseCode As String = GetSetting(AppSettings2._resourceName, "设置", "LicenseCode", "")
        LicenseManager.ActivateLicense(LicenseCode)

#Region " 文件对话框过滤器 "

        ' The first open entry accepts both extensions; LoadFile chooses the reader from the
        ' picked file's extension, not from the filter used.
        OpenDialog.Filter = "所有资源文件 (*.resources, *.resX)|*.resources;*.resX|" & _
            "Resource Files " & AppSettings.Version & ".0 (*.resources)|*.resources|" & _
            "ResX Files v2.0 (*.resX)|*.resX"
        ' Entry order is relied on: SaveFile preselects FilterIndex 1 for .resources and 2 for
        ' .resX, so these two must stay first and in this order.
        SaveDialog.Filter = "" & AppSettings.Version & ".0 (*.resources)|*.resources|" & _
            "ResX Files v2.0 (*.resX)|*.resX|" & _
            "所有文件 (*.*)|*.*"

#End Region

#Region " 更改顶层控件上的默认字体 "

        ' Fonts set on the form and top-level strips are inherited by child controls that have no
        ' font of their own, the usual ambient behaviour of WinForms.
        Me.Font = AppSettings2._menuFont
        ToolbarControl1.Font = AppSettings2._menuFont
        ContextMenu2.Font = AppSettings2._menuFont
        imgButton.Font = New Font(AppSettings2._menuFontName, 9, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))

#End Region

        ' Theming runs last, after InitializeComponent has created the controls it colours.
        Call ApplyTheme()

    End Sub

#Region " 配色助手 "

    ''' <summary>
    ''' Mixes two colours channel by channel, giving firstColor the weight amount/255 and
    ''' secondColor the rest. For white (255) over black (0) at amount 100, each channel is 255 ×
    ''' 100 / 255 + 0 = 100, a dark grey; amount 255 returns firstColor and 0 returns secondColor.
    ''' Amount is meant to stay within 0 to 255, since larger or negative weights can push a channel
    ''' outside the Byte range and make CByte throw.
    ''' </summary>
    Friend Shared Function BlendColors(ByVal firstColor As Color, ByVal secondColor As Color, ByVal amount As Integer) As Color

        ' Alpha is forced to 255 on both inputs, so translucent colours such as the colorization
        ' value blend as opaque ones and the result is always opaque.
        Dim colorA As Color = Color.FromArgb(255, firstColor)
        Dim colorB As Color = Color.FromArgb(255, secondColor)

        Dim redA As Single = colorA.R
        Dim greenA As Single = colorA.G
        Dim blueA As Single = colorA.B
        Dim redB As Single = colorB.R
        Dim greenB As Single = colorB.G
        Dim blueB As Single = colorB.B

        ' CByte rounds the Single result to the nearest whole value, so 100.4 becomes 100 and
        ' 100.6 becomes 101.
        Dim red As Single = redA * amount / 255.0F + redB * CSng((255 - amount) / 255.0)
        Dim redByte As Byte = CByte(red)
        Dim green As Single = greenA * amount / 255.0F + greenB * CSng((255 - amount) / 255.0)
        Dim greenByte As Byte = CByte(green)
        Dim blue As Single = blueA * amount / 255.0F + blueB * CSng((255 - amount) / 255.0)
        Dim blueByte As Byte = CByte(blue)

        Return Color.FromArgb(255, redByte, greenByte, blueByte)

    End Function

#End Region

#Region " 添加最近使用的文件到工具栏 "

    ''' <summary>
    ''' Rebuilds the open button's drop-down from values MRU1 to MRU15 under _mruKeyPath, the key
    ''' where SaveSetting keeps this program's 设置 section, skipping missing or empty numbers so gaps
    ''' don't produce blank items. Each item's click goes to MRUMenuItem_Click.
    ''' </summary>
    Private Sub LoadMruList()

        ' 清除旧项以保证正确的 DropDownItems 顺序
        _openButton.DropDownItems.Clear()

        ' 打开注册表项
        Dim regKey As RegistryKey = _
            Registry.CurrentUser.OpenSubKey(_mruKeyPath)
        ' 如果该键不存在，则退出
        If regKey Is Nothing Then Exit Sub

        Dim path As String
        ' 检索存储的路径
        For i As Integer = 1 To 15
            Dim keyValueName As String = "MRU" & i.ToString
            ' A missing value reads as an empty string through the default argument.
            path = CStr(regKey.GetValue(keyValueName, ""))
            ' 如果检索到路径，则显示路径和工具提示
            If path.Length > 0 Then
                Dim item As ToolStripMenuItem = _
                    New ToolStripMenuItem(path, Nothing, AddressOf MRUMenuItem_Click)
                ' GetFullPath resolves a stored relative path against the current directory for
                ' the tooltip only; the item text keeps the stored path, which is what LoadFile
                ' receives.
                item.ToolTipText = IO.Path.GetFullPath(path)
                _openButton.DropDownItems.Add(item)
            End If
        Next
        regKey.Close()
    End Sub

#End Region

#Region " MRU 单击处理程序 "

    ''' <summary>
    ''' Opens the clicked recent file. On success it is removed and re-added so it moves to MRU1,
    ''' because AddMRU returns without changes when the path is already listed; on failure LoadFile
    ''' has already removed the registry value and this drops the menu item too.
    ''' </summary>
    Private Sub MRUMenuItem_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs)

        ' 尝试打开该文件
        If Not Me.LoadFile(CType(sender, ToolStripMenuItem).Text) Then
            ' 无法打开，从列表中删除它
            _openButton.DropDownItems.Remove(CType(sender, ToolStripMenuItem))
        Else
            ' 文件已成功加载，先删除该条目
            Me.RemoveMRU(CType(sender, ToolStripMenuItem).Text)

            ' 再作为第一个记录添加
            Me.AddMRU(CType(sender, ToolStripMenuItem).Text)
        End If
    End Sub

#End Region

#Region " AddRemoveMRU 处理 "

    ' 向最近使用的文件列表添加一个文件
    Private Sub AddMRU(ByVal path As String)

        ' 打开存储 MRU 项的注册表项
        Dim regKey As RegistryKey = _
            Registry.CurrentUser.OpenSubKey(_mruKeyPath, True)

        ' 如果不存在，则将此文件作为第一项添加
        If regKey Is Nothing Then
            ' Without the key there is no list yet; SaveSetting creates the key and MRU1, and the
            ' drop-down is reset to that single item.
            _openButton.DropDownItems.Clear()
            SaveSetting(AppSettings2._resourceName, "设置", "MRU1", path)
            _openButton.DropDownItems.Add(New ToolStripMenuItem(path, Nothing, AddressOf MRUMenuItem_Click))
            Exit Sub
        End If

        ' A path already stored under any number leaves the list and its order untouched;
        ' MRUMenuItem_Click removes it first when it has to move to the top.
        Dim oldMRU As String

        ' 检查该条目是否已经存在
        For i As Integer = 1 To 15
            Dim oldValueName As String = "MRU" & i.ToString
            oldMRU = CStr(regKey.GetValue(oldValueName, ""))
            If oldMRU = path Then
                regKey.Close()
                Exit Sub
            End If
        Next
        ' 使用临时哈希表将现有项目后移一位
        Dim mruDictionary As New Specialized.OrderedDictionary()
        ' Every existing value is deleted and re-stored one place lower and without gaps: with
        ' MRU1=A and MRU3=B, adding C gives MRU1=C, MRU2=A, MRU3=B. index counts only non-empty
        ' values, so at most 14 old entries survive as MRU2 to MRU15 and a fifteenth is dropped.
        Dim index As Integer = 1
        For i As Integer = 1 To 15
            Dim testValueName As String = "MRU" & i.ToString
            Dim testMRU As String = CStr(regKey.GetValue(testValueName, ""))
            If testMRU.Length > 0 Then
                ' 删除此 MRU
                regKey.DeleteValue(testValueName, True)
                ' 最多保留 15 项
                If index < 15 Then mruDictionary.Add("MRU" & CStr(index + 1), testMRU)
                index += 1
            End If
        Next
        ' 创建第一个 MRU 值
        _openButton.DropDownItems.Clear()
        ' Writing MRU1 first and then the dictionary in insertion order keeps the drop-down items
        ' in the same order as the numbered values.
        SaveSetting(AppSettings2._resourceName, "设置", "MRU1", path)
        _openButton.DropDownItems.Add(New ToolStripMenuItem(path, Nothing, AddressOf MRUMenuItem_Click))
        ' 接下来，存储所有其他的 MRU 值
        For Each key As String In mruDictionary.Keys
            SaveSetting(AppSettings2._resourceName, "设置", key, mruDictionary(key).ToString)
            _openButton.DropDownItems.Add(New ToolStripMenuItem(mruDictionary(key).ToString, Nothing, AddressOf MRUMenuItem_Click))
        Next

        regKey.Close()

    End Sub

    ' 从 MRU 列表中删除一个文件
    Private Sub RemoveMRU(ByVal path As String)

        ' 打开存储 MRU 项的注册表项
        Dim regKey As RegistryKey = _
            Registry.CurrentUser.OpenSubKey(_mruKeyPath, True)

        ' 检查该项是否存在
        If regKey Is Nothing Then Exit Sub

        ' Deletes every numbered value equal to the path without renumbering the rest, leaving a
        ' gap that LoadMruList skips and the next AddMRU compacts.
        Dim oldMRU As String
        ' 查找路径并删除条目
        For i As Integer = 1 To 15
            Dim oldValueName As String = "MRU" & i.ToString
            oldMRU = CStr(regKey.GetValue(oldValueName, ""))
            If oldMRU = path Then
                regKey.DeleteValue(oldValueName, True)
            End If
        Next
        regKey.Close()

    End Sub

#End Region

#Region " 获取嵌入的资源映像 "

    ''' <summary>
    ''' Returns the named image from the embedded Images resources; a missing name gives Nothing,
    ''' and an entry that isn't a Bitmap makes DirectCast throw.
    ''' </summary>
    <DebuggerHidden()> _
    Public Shared Function GetBitmapResource(ByVal resourceName As String) As Bitmap
        Return DirectCast(resourceMan.GetObject(resourceName), _
                            Bitmap)
    End Function

#End Region

    ''' <summary>
    ''' Only the sort column changes; order and column type stay as frmMain_Load configured them,
    ''' and Sort reapplies the sorter. Both cursor properties are set so the wait cursor shows at
    ''' once and over the whole form.
    ''' </summary>
    Private Sub lvImageList_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvImageList.ColumnClick

        Me.Cursor = Cursors.WaitCursor
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        _sorter.SortColumn = e.Column
        ' 排序 ListView 控件
        lvImageList.Sort()
        Me.Cursor = Cursors.Default
        Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Each 100 ms tick raises Opacity by 0.4; Form clamps values above 1 to exactly 1, so the tick
    ''' after full opacity matches the test, unhooks the handler and disposes the timer.
    ''' </summary>
    Private Sub _fadeTimer_Tick(ByVal sender As [Object], ByVal e As EventArgs)
        If Me.Opacity = 1 Then
            ' 停止定时器
            _fadeTimer.[Stop]()
            ' 处置定时器
            RemoveHandler _fadeTimer.Tick, AddressOf _fadeTimer_Tick
            _fadeTimer.Dispose()
            _fadeTimer = Nothing
        Else
            ' 逐步增加不透明度以平滑显示
            Me.Opacity += 0.4
        End If
    End Sub

    ''' <summary>
    ''' Builds the runtime toolbar, resource type list, preview box and language lists, restores
    ''' window bounds and recent files, opens a file named on the command line and starts the
    ''' fade-in. Order matters: PreviewBox exists before ClearDocument clears it, and the toolbar
    ''' exists before Application.Idle starts calling UpdateToolbarState, which addresses items by
    ''' index.
    ''' </summary>
    <DebuggerHidden()> _
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Dim index As Integer

        Windows.Forms.Application.DoEvents()

        ' 创建列表视图列排序
        _sorter = New AppSettings2.ListViewItemSorter(0, SortOrder.Ascending, AppSettings2.ListViewItemSorter.ColumnDataType.Text)
        _sorter.ColumnDataTypes = New AppSettings2.ListViewItemSorter.ColumnDataType() {AppSettings2.ListViewItemSorter.ColumnDataType.Text}
        lvImageList.ListViewItemSorter = _sorter

        LoadMruList() ' 添加 MRU 到工具栏

        ' Items are added in a fixed order and then reached by position: 0 new window, 2 open, 3
        ' close, 4 save, 5 save as, 7 add, 8 delete, 9 export, 11 undo, 12 redo, 14 go to label,
        ' 15 search, 17 about, with separators at 1, 6, 10, 13 and 16. UpdateToolbarState,
        ' ClearDocument, LoadFile and the grid handler use these numbers, so inserting an item
        ' shifts every later one.
        With ToolbarControl1.Items
            .Add(New ToolStripButton("新建窗口", Nothing, AddressOf tsmiNewWindow_Click))
            ToolbarControl1.Items(0).DisplayStyle = ToolStripItemDisplayStyle.Image
            ToolbarControl1.Items(0).Image = Me.Icon.ToBitmap

            .Add(New ToolStripSeparator)

            _openButton.ImageIndex = 0
            _openButton.DisplayStyle = ToolStripItemDisplayStyle.Image
            _openButton.Font = AppSettings2._menuFont
            cbSearch.Font = AppSettings2._menuFont
            cbSearch.AutoCompleteMode = AutoCompleteMode.Append
            cbSearch.AutoCompleteSource = AutoCompleteSource.ListItems
            ' Only the button part opens the dialog; the arrow shows the recent files that
            ' LoadMruList added.
            AddHandler _openButton.ButtonClick, AddressOf _openButton_ButtonClick
            .Add(_openButton)

            .Add(New ToolStripButton("关闭", Nothing, AddressOf tsmiClose_Click))
            ToolbarControl1.Items(3).ImageIndex = 9
            ToolbarControl1.Items(3).DisplayStyle = ToolStripItemDisplayStyle.Image

            .Add(New ToolStripButton("保存", Nothing, AddressOf tsmiSave_Click))
            ToolbarControl1.Items(4).ImageIndex = 1
            ToolbarControl1.Items(4).DisplayStyle = ToolStripItemDisplayStyle.Image

            .Add(New ToolStripButton("另存为", Nothing, AddressOf tsmiSaveAs_Click))
            ToolbarControl1.Items(5).ImageIndex = 7
            ToolbarControl1.Items(5).DisplayStyle = ToolStripItemDisplayStyle.Image

            .Add(New ToolStripSeparator)

            .Add(New ToolStripButton("添加", Nothing, AddressOf tsmiAdd_Click))
            ToolbarControl1.Items(7).ImageIndex = 2
            ToolbarControl1.Items(7).DisplayStyle = ToolStripItemDisplayStyle.Image

            .Add(New ToolStripButton("删除", Nothing, AddressOf tsmiDelete_Click))
            ToolbarControl1.Items(8).ImageIndex = 3
            ToolbarControl1.Items(8).DisplayStyle = ToolStripItemDisplayStyle.Image

            .Add(New ToolStripButton("导出", Nothing, AddressOf tsmiExport_Click))
            ToolbarControl1.Items(9).ImageIndex = 8
            ToolbarControl1.Items(9).DisplayStyle = ToolStripItemDisplayStyle.Image

            .Add(New ToolStripSeparator)

            .Add(New ToolStripButton("撤销", Nothing, AddressOf tsmiUndo_Click))
            ToolbarControl1.Items(11).ImageIndex = 11
            ToolbarControl1.Items(11).DisplayStyle = ToolStripItemDisplayStyle.Image

            .Add(New ToolStripButton("恢复", Nothing, AddressOf tsmiRedo_Click))
            ToolbarControl1.Items(12).ImageIndex = 12
            ToolbarControl1.Items(12).DisplayStyle = ToolStripItemDisplayStyle.Image

            .Add(New ToolStripSeparator)

            .Add(New ToolStripButton("转到标签", Nothing, AddressOf tsmiGotoLabel_Click))
            ToolbarControl1.Items(14).ImageIndex = 10
            ToolbarControl1.Items(14).DisplayStyle = ToolStripItemDisplayStyle.Image

            .Add(cbSearch)

            .Add(New ToolStripSeparator)

            .Add(New ToolStripDropDownButton("关于", Nothing))
            ToolbarControl1.Items(17).ImageIndex = 6
            ToolbarControl1.Items(17).DisplayStyle = ToolStripItemDisplayStyle.Image

            ' The about drop-down reuses menu items created by the designer: feedback, update, a
            ' separator, reset and about.
            DirectCast(ToolbarControl1.Items(17), ToolStripDropDownButton).DropDownItems.AddRange(New ToolStripItem() {tsmiFeedback, tsmiUpdate, ToolStripSeparator3, tsmiReset, tsmiAbout})

        End With

        ' 几个菜单项的图标
        tsmiFeedback.Image = GetBitmapResource("mail")
        tsmiUpdate.Image = GetBitmapResource("home")
        Button1.Image = GetBitmapResource("lang")
        tsmiAbout.Image = ToolbarControl1.Items(17).Image
        tsmiAbout.Text = "关于 " & AppSettings2._resourceTitle

        ' Created in code and placed on Panel1 at a fixed spot; Center fit mode and ApplyFit in
        ' frmMain_ResizeEnd handle the image's placement.
        PreviewBox = New PictureBoxEx

        '
        'PictureBox1
        '
        PreviewBox.Location = New System.Drawing.Point(232, 42)
        PreviewBox.Name = "PictureBox1"
        PreviewBox.Size = New System.Drawing.Size(40, 24)
        PreviewBox.TabIndex = 10
        PreviewBox.TabStop = False
        PreviewBox.Mode = PictureBoxEx.FitMode.Center
        Panel1.Controls.Add(PreviewBox)

        ' The comment fields stay hidden until a .resX file is opened, since LoadFile shows them
        ' only for that format.
        lblComment.Visible = False
        txtComment.Visible = False
        lblComment2.Visible = False

        ' 将资源类型填充到组合框
        With comboBoxAdd
            ' Item order is a contract: 0 Bitmap, 1 Icon, 2 String, 3 ImageListStreamer, 4 Cursor
            ' and, on builds other than v2, 5 the pinned buffer stream type.
            ' comboBoxAdd_SelectedIndexChanged, imgButton_Click, btnSave_Click and the grid
            ' selection handler select or test these indices directly; the grid handler appends
            ' further types after them.
            .Items.Add(GetType(Bitmap))
            .Items.Add(GetType(Icon))
            .Items.Add(GetType(String))
            .Items.Add(GetType(ImageListStreamer))
            .Items.Add(GetType(Cursor))
            If AppSettings.Version <> "v2" Then .Items.Add(Type.GetType("System.IO.PinnedBufferMemoryStream"))
            .SelectedIndex = 0
        End With

        ' Runs only after PreviewBox exists because it clears PreviewBox.Image; it also sets the
        ' initial title and disables the file commands.
        ClearDocument()

        ' 添加所有可用的语言到组合框
        ComboBox1.BeginUpdate() : ComboBox2.BeginUpdate()
        For index = 0 To _languageNames.Length - 1
            ComboBox1.Items.Add(New LanguageItem(_languageCodes(index), _languageNames(index)))
            ComboBox2.Items.Add(New LanguageItem(_languageCodes(index), _languageNames(index)))
        Next
        ComboBox2.Sorted = True : ComboBox2.Sorted = False
        ComboBox1.Sorted = True : ComboBox1.Sorted = False
        ComboBox1.EndUpdate() : ComboBox2.EndUpdate()

        Try
            ' Maps the saved code to its display name through the shared index and then to its
            ' position in the sorted list. An unknown code makes IndexOf return -1, and indexing
            ' _languageNames with it throws, which the Catch turns into index 0; a name
            ' FindStringExact can't find gives -1, which Finally replaces.
            ComboBox1.SelectedIndex = ComboBox1.FindStringExact(_languageNames(Array.IndexOf(_languageCodes, GetSetting(AppSettings2._resourceName, "设置", "SrcLang", "en"))))
        Catch
            ComboBox1.SelectedIndex = 0
        Finally
            If ComboBox1.SelectedIndex = -1 AndAlso ComboBox1.Items.Count > 0 Then
                ComboBox1.SelectedIndex = 0
            End If
        End Try

        Try
            ' Same lookup for the target language with "de" as default; when the name isn't found,
            ' Finally falls back to the second entry rather than the first.
            ComboBox2.SelectedIndex = ComboBox2.FindStringExact(_languageNames(Array.IndexOf(_languageCodes, GetSetting(AppSettings2._resourceName, "设置", "DescLang", "de"))))
        Catch
            ComboBox2.SelectedIndex = 0
        Finally
            If ComboBox2.SelectedIndex = -1 AndAlso ComboBox2.Items.Count > 1 Then
                ComboBox2.SelectedIndex = 1
            End If
        End Try

        ' Application.Idle runs UpdateToolbarState whenever the message queue empties, so button
        ' states follow the document without explicit refresh calls.
        AddHandler Application.Idle, AddressOf Me.UpdateToolbarState

        ' 配置文件夹浏览对话框
        FolderDialog.Description = "目标路径:"
        ' Defaults to the user's documents folder until an export stores LastFolder.
        FolderDialog.SelectedPath = GetSetting(AppSettings2._resourceName, "设置", "LastFolder", Environment.GetFolderPath(System.Environment.SpecialFolder.Personal))

        ' 加载窗体位置和大小
        LoadWindowPosition()

        ' 检查命令行参数
        If Environment.GetCommandLineArgs().Length > 1 Then
            ' Only the first argument is considered. A file that exists with a .resources or .resx
            ' extension in any case is opened and, if that succeeds, recorded in the recent list;
            ' anything else closes the form after the message.
            Dim fileInfo As New FileInfo(Environment.GetCommandLineArgs()(1))
            If fileInfo.Exists AndAlso _
                (fileInfo.Extension.ToLower = ".resources" OrElse _
                fileInfo.Extension.ToLower = ".resx") Then
                ' 文件存在，并有一个有效的文件扩展名
                If Me.LoadFile(Environment.GetCommandLineArgs()(1)) Then Me.AddMRU(Environment.GetCommandLineArgs()(1))
            Else
                ' 指定的文件不存在，或没有一个有效的文件扩展名
                MessageBox.Show("'" & Environment.GetCommandLineArgs()(1).ToString _
                    & "' 不存在或不是一个资源文件(*.resources/*.resX).", _
                    Application.ProductName, _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Exclamation)
                Me.Close()
            End If
        End If

        ' 淡入定时器
        _fadeTimer.Interval = 100
        AddHandler _fadeTimer.Tick, AddressOf _fadeTimer_Tick
        _fadeTimer.Start()

        AppSettings2.MemoryOptimizer.TrimWorkingSet()

    End Sub

#Region " 加载最后一个窗体位置 "

    ''' <summary>
    ''' Restores saved bounds using two sentinels: a Width of 0 means no size was saved and gives
    ''' 500×600, and a Left of -111 means no position was saved and centres the form. Saved sizes
    ''' are raised to at least 400×500, the same minimum frmMain_ResizeEnd enforces.
    ''' </summary>
    Private Sub LoadWindowPosition()

        Dim formSize As Size

        ' 确定窗体的大小
        If CInt(GetSetting(AppSettings2._resourceName, "设置", "Width", 0.ToString)) = 0 Then
            formSize = New Size(500, 600)
        Else
            formSize = New Size( _
                       CInt(GetSetting(AppSettings2._resourceName, "设置", "Width", Me.Width.ToString)), _
                       CInt(GetSetting(AppSettings2._resourceName, "设置", "Height", Me.Height.ToString)))

            ' 确保窗体不小于最小大小
            If formSize.Width < 400 Then formSize.Width = 400
            If formSize.Height < 500 Then formSize.Height = 500
        End If

        Dim formLocation As Point
        If CInt(GetSetting(AppSettings2._resourceName, "设置", "Left", (-111).ToString)) = -111 Then
            ' Centring uses half of the Right and Bottom edges of the working area under the
            ' mouse: with Right 1920, Bottom 1040 and a 500×600 form the location is (960 − 250,
            ' 520 − 300) = (710, 220).
            formLocation = New Point( _
                        CInt(Screen.FromPoint(Windows.Forms.Cursor.Position).WorkingArea.Right / 2) - CInt(formSize.Width / 2), _
                        CInt(Screen.FromPoint(Windows.Forms.Cursor.Position).WorkingArea.Bottom / 2) - CInt(formSize.Height / 2))
        Else
            formLocation = New Point( _
                CInt(GetSetting(AppSettings2._resourceName, "设置", "Left", Me.Left.ToString)), _
                CInt(GetSetting(AppSettings2._resourceName, "设置", "Top", Me.Top.ToString)))
            ' 保持窗体的左上角可见
            If formLocation.X < -4 Then formLocation.X = -4
            If formLocation.Y < -4 Then formLocation.Y = -4
            ' 确保窗体可见
            If Not IsOnScreen(New Rectangle(formLocation, formSize)) Then
                ' A saved position whose rectangle touches no screen's working area falls back to
                ' the same centring.
                formLocation = New Point( _
                            CInt(Screen.FromPoint(Windows.Forms.Cursor.Position).WorkingArea.Right / 2) - CInt(formSize.Width / 2), _
                            CInt(Screen.FromPoint(Windows.Forms.Cursor.Position).WorkingArea.Bottom / 2) - CInt(formSize.Height / 2))
            End If
        End If

        ' Location and size are applied together; maximising comes after, so the saved normal
        ' bounds stay as the restore size.
        Me.SetBounds(formLocation.X, formLocation.Y, formSize.Width, formSize.Height)

        If CBool(GetSetting(AppSettings2._resourceName, "设置", "Maximize", False.ToString)) Then
            Me.WindowState = FormWindowState.Maximized
        End If

    End Sub

    ' 检查窗体是否在某个屏幕上可见
    Private Function IsOnScreen(ByVal bounds As Rectangle) As Boolean
        ' Any overlap with any screen's working area counts, so a form with only a sliver visible
        ' is accepted.
        For Each screenItem As Screen In Screen.AllScreens
            If screenItem.WorkingArea.IntersectsWith(bounds) Then
                Return True
            End If
        Next screenItem
        Return False
    End Function

#End Region

#Region " 窗体关闭时保存 "

    ''' <summary>
    ''' Offers to save a dirty document, then writes the languages, window state and bounds to the
    ''' registry and copies the registry section into the XML settings file. The Exit Sub on
    ''' e.Cancel leaves settings untouched when the close is aborted.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing

        If _document IsNot Nothing AndAlso _document.IsDirty Then

            Select Case MessageBox.Show( _
                "您想要保存当前的更改吗？", _
                "保存更改吗？", _
                MessageBoxButtons.YesNoCancel, _
                MessageBoxIcon.Question)

                Case Windows.Forms.DialogResult.No

                Case Windows.Forms.DialogResult.Cancel
                    ' 取消关闭
                    e.Cancel = True

                Case Windows.Forms.DialogResult.Yes
                    ' SaveFile returns False on a cancelled dialog or a write error; both keep the
                    ' form open.
                    If Not Me.SaveFile(False) Then
                        ' 保存文件出现问题时取消关闭
                        e.Cancel = True
                    End If

            End Select

        End If
        ' 取消关闭时不保存也不清理设置
        If e.Cancel Then Exit Sub

        ' 保存用户选择的语言
        SaveSetting(AppSettings2._resourceName, "设置", "SrcLang", (CType(ComboBox1.SelectedItem, LanguageItem)).ShortId)
        SaveSetting(AppSettings2._resourceName, "设置", "DescLang", (CType(ComboBox2.SelectedItem, LanguageItem)).ShortId)

        ' Bounds are stored only in Normal state, so closing while maximised keeps the last
        ' restored size and position for the next start.
        SaveSetting(AppSettings2._resourceName, "设置", "Maximize", (Me.WindowState = FormWindowState.Maximized).ToString)
        If Me.WindowState = FormWindowState.Normal Then
            SaveSetting(AppSettings2._resourceName, "设置", "Left", Me.Left.ToString)
            SaveSetting(AppSettings2._resourceName, "设置", "Top", Me.Top.ToString)
            SaveSetting(AppSettings2._resourceName, "设置", "Width", Me.Width.ToString)
            SaveSetting(AppSettings2._resourceName, "设置", "Height", Me.Height.ToString)
        End If

        ' Counts processes with this executable's name; when another instance is running the
        ' registry values are kept for it after being copied to XML, otherwise each one is deleted
        ' as it is copied.
        Dim otherInstances As Boolean = (Process.GetProcessesByName(IO.Path.GetFileNameWithoutExtension(Windows.Forms.Application.ExecutablePath)).Length > 1)

        Try

            ' For each section the loop creates the element when it is missing and queries again,
            ' then RemoveAll clears its old attributes so values gone from the registry don't
            ' survive in the file.
            For Each section As String In _settingSections
                Do
                    AppSettings2._settingsXmlNodes = AppSettings2._settingsXml.DocumentElement.SelectNodes("/" & AppSettings2._resourceName & "/" & section)
                    If AppSettings2._settingsXmlNodes.Count > 0 Then Exit Do
                    AppSettings2._settingsXml.DocumentElement.AppendChild(AppSettings2._settingsXml.CreateElement(section))
                Loop
                AppSettings2._settingsXmlNodes(0).RemoveAll()
                Dim settingsKey As RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\" & AppSettings2._resourceName & "\" & section, True)
                If settingsKey IsNot Nothing Then
                    For Each valueName As String In settingsKey.GetValueNames
                        ' Each value name gets a Z prefix, e.g. MRU1 becomes ZMRU1, which the
                        ' constructor's Substring(1) removes on the next start.
                        Dim attributeName As String = "Z" & valueName
                        Dim value As String = settingsKey.GetValue(valueName).ToString
                        ' Values with a colon after their first character get special handling. If
                        ' the character three places after that colon is also a colon, as in
                        ' 12:34:56, the value is left out of the file; if a backslash follows the
                        ' colon, as in C:\Work\a.resx, the path is rewritten relative to the
                        ' program folder by MakeRelativePath.
                        Dim colonIndex As Integer = value.IndexOf(":")
                        If colonIndex > 0 Then
                            If (colonIndex + 3 < value.Length AndAlso (value.Substring((colonIndex + 3), 1) = ":")) Then
                                Continue For
                            Else
                                If (colonIndex + 1 < value.Length AndAlso (value.Substring((colonIndex + 1), 1) = "\")) Then
                                    value = Me.MakeRelativePath(Windows.Forms.Application.StartupPath & "\", value)
                                End If
                            End If
                        End If
                        Dim settingAttribute As XmlAttribute = AppSettings2._settingsXml.CreateAttribute(attributeName)
                        settingAttribute.Value = value
                        AppSettings2._settingsXmlNodes(0).Attributes.Append(settingAttribute)
                        If Not otherInstances Then
                            settingsKey.DeleteValue(valueName)
                        End If
                    Next
                    settingsKey.Close()
                End If
            Next
            ' The file is saved only after every section copied without error; any exception skips
            ' the save and is ignored.
            AppSettings2._settingsXml.Save(AppSettings2._configFilePath)
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' DeleteSetting removes this program's whole registry tree, whose values the XML file now
    ''' holds, and errors such as a missing tree are ignored. The current process is then killed, so
    ''' it ends as soon as this handler runs.
    ''' </summary>
    Private Sub frmMain_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
        Try
            ' 退出时清理注册表中的设置
            DeleteSetting(AppSettings2._resourceName)
        Catch
        End Try

        Process.GetProcessById(Process.GetCurrentProcess.Id).Kill()

    End Sub

#End Region

#Region " 相对路径 "

    ''' <summary>
    ''' 返回相对于起始路径的文件路径，并对 URL 字符串解码。
    ''' </summary>
    ''' <param name="startPath">起始路径。</param>
    ''' <param name="filePath">要转换的文件路径。</param>
    Public Function MakeRelativePath(ByVal startPath As String, _
        ByVal filePath As String) As String
        ' startPath must end in a separator for its last folder to count as a directory, which
        ' frmMain_Closing provides. With start C:\App\ and file C:\App\data\my file.resx the
        ' relative URI is data/my%20file.resx, and UnescapeDataString gives data/my file.resx with
        ' a forward slash. If either string can't form an absolute Uri, the exception is swallowed
        ' and filePath comes back unchanged.
        Dim result As String = filePath
        Try
            result = Uri.UnescapeDataString( _
              New Uri(startPath).MakeRelativeUri(New Uri(filePath)).OriginalString)
        Catch
        End Try

        Return result
    End Function

#End Region

#Region " 窗体大小更改 "

    ''' <summary>
    ''' Re-fits the preview image after the user finishes resizing and enforces the same 400×500
    ''' minimum as LoadWindowPosition.
    ''' </summary>
    Private Sub frmMain_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ResizeEnd

        ' 重置图片框大小
        If PreviewBox IsNot Nothing AndAlso PreviewBox.Image IsNot Nothing Then
            PreviewBox.ApplyFit()
        End If

        ' Size enforcement is skipped while the form is hidden.
        If Not Me.Visible Then
            Exit Sub
        End If

        ' 确保窗体不小于最小大小
        If Me.WindowState = FormWindowState.[Normal] Then
            Dim width As Integer = Me.Width
            Dim height As Integer = Me.Height
            If width < 400 Then
                width = 400
            End If
            If height < 500 Then
                height = 500
            End If
            ' 只有大小需要更改时才更新，防止无休止的事件循环
            If width = Me.Width AndAlso height = Me.Height Then
                Exit Sub
            End If
            Me.Size = New Size(width, height)
        End If
    End Sub

#End Region

#Region " 搜索框回车 "

    ''' <summary>
    ''' Enter searches resource labels for the trimmed, lowered text and selects the first match; a
    ''' miss leaves categoryIndex at -1 and selects nothing. Focus moves to the grid either way, and
    ''' each new distinct text joins the drop-down list used by AutoComplete.
    ''' </summary>
    Private Sub cbSearch_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles cbSearch.KeyDown

        Dim categoryIndex As Integer = -1
        Dim itemIndex As Integer

        Select Case e.KeyCode

            Case Keys.Enter

                Me.FindPropertyGridItem(cbSearch.Text.Trim.ToLower, categoryIndex, itemIndex)
                If categoryIndex >= 0 Then _rootGridItem.GridItems.Item(categoryIndex).GridItems.Item(itemIndex).Select()
                PropertyGrid1.Focus()
                If Not cbSearch.Items.Contains(cbSearch.Text.Trim) Then
                    cbSearch.Items.Add(cbSearch.Text.Trim)
                End If
        End Select

    End Sub

#End Region

#Region " 查找资源 "

    ''' <summary>
    ''' Scans categories and their items in grid order for the first label that contains searchText,
    ''' using Like with * on both sides. Labels are lowered before comparing, so callers pass
    ''' lower-case text, and characters such as ?, # and [ in it act as Like pattern characters.
    ''' Results come back through the ByRef arguments, left unchanged when nothing matches.
    ''' </summary>
    Public Sub FindPropertyGridItem(ByVal searchText As String, ByRef categoryIndex As Integer, ByRef itemIndex As Integer)

        Me.FindRootGridItem(PropertyGrid1.SelectedGridItem)

        If Not _rootGridItem Is Nothing Then

            Dim i, j As Integer

            ' When an inner loop runs to its end without Exit For, j equals that category's Count,
            ' so j < Count afterwards means a match; the same test on i ends the outer loop.
            For i = 0 To _rootGridItem.GridItems.Count - 1
                For j = 0 To _rootGridItem.GridItems.Item(i).GridItems.Count - 1
                    If _rootGridItem.GridItems.Item(i).GridItems.Item(j).Label.ToLower Like "*" & searchText & "*" Then
                        Exit For
                    End If
                Next

                If j < _rootGridItem.GridItems.Item(i).GridItems.Count Then
                    Exit For
                End If
            Next

            If i < _rootGridItem.GridItems.Count Then
                categoryIndex = i
                itemIndex = j
            End If

        End If

    End Sub

#End Region

#Region " 为窗体应用主题 "

    ''' <summary>
    ''' Takes the form colour from the DWM colorization colour when composition is on, or from the
    ''' saved 颜色 setting otherwise, then builds a ColorTable2 from it for MenuRenderer and, with
    ''' composition, extends the frame over the client area. An error while reading the colour
    ''' leaves BackColor unchanged and theming continues from it.
    ''' </summary>
    Friend Sub ApplyTheme()

        Dim table As New ColorTable2

        Try

            ' 启用桌面合成时使用窗口着色颜色，否则使用保存的设置
            If AppSettings2._isCompositionEnabled Then

                Dim regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\DWM\")

                If regKey Is Nothing Then
                    Exit Try
                End If

                ' The colorization value is read as a signed ARGB integer, falling back to the
                ' current BackColor when absent; blending at 100 keeps about 39 % of it over
                ' white.
                Me.BackColor = BlendColors(Color.FromArgb(CInt(regKey.GetValue("ColorizationColor", Me.BackColor.ToArgb))), Color.White, 100)

                regKey.Close()

            Else

                ' The setting holds a ToArgb value as decimal text; the default is the system
                ' control colour.
                Me.BackColor = Color.FromArgb(CInt(GetSetting(AppSettings2._resourceName, "设置", "颜色", SystemColors.Control.ToArgb.ToString)))

            End If

        Catch

        End Try

        ' 设置主窗体颜色
        GroupBox1.BackColor = Me.BackColor
        Splitter1.SplitterColor = ControlPaint.LightLight(Me.BackColor)
        ' A weight of 220 keeps about 86 % of BackColor and adds 14 % of its dark shade.
        StatusBar1.BackColor = BlendColors(Me.BackColor, ControlPaint.Dark(Me.BackColor), 220)

        ' 提供渲染器颜色（不使用系统默认颜色）
        With table
            ' UseSystemColors False makes the renderer use these colours; most later entries copy
            ' the three gradient colours or the selection border so pressed states, borders and
            ' separators stay consistent with them.
            .UseSystemColors = False
            .GradientBeginColor = ControlPaint.Light(Me.BackColor)
            .GradientMiddleColor = Me.BackColor
            .GradientEndColor = BlendColors(Me.BackColor, ControlPaint.Dark(Me.BackColor), 220)

            .StatusStripBeginColor = Me.BackColor
            .StatusStripEndColor = Me.BackColor
            ' MenuItemSelectedGradientBegin isn't assigned in this block, so it holds the table's
            ' own value, and the selection start is about 59 % white blended with it.
            .SelectedGradientBeginColor = BlendColors(Color.White, .MenuItemSelectedGradientBegin, 150)
            .SelectedBorderColor = BlendColors(.SelectedGradientBeginColor, ControlPaint.Dark(.SelectedGradientBeginColor), 150)
            .SelectedGradientEndColor = .SelectedBorderColor

            .ImageMarginMiddleColor = .GradientBeginColor
            .PressedGradientBeginColor = .GradientBeginColor
            .PressedGradientMiddleColor = .GradientMiddleColor
            .PressedGradientEndColor = .GradientEndColor
            .ContentPanelBeginColor = .StatusStripBeginColor
            .ContentPanelEndColor = .StatusStripEndColor
            .CheckedBorderColor = .SelectedBorderColor
            .PressedBorderColor = .SelectedBorderColor
            .SeparatorDarkColor = .GradientEndColor
            .MenuStripEndColor = .GradientEndColor
            .MenuStripBeginColor = .GradientMiddleColor
            .ImageMarginBeginColor = Me.BackColor
            .ImageMarginEndColor = .GradientEndColor
            .MenuBorderColor = .SeparatorDarkColor
            .BorderColor = .SeparatorDarkColor
            .DropDownBackgroundColor = .GradientBeginColor
        End With

        StatusBar1.BackColor = BlendColors(Me.BackColor, ControlPaint.Dark(Me.BackColor), 220)
        ' The renderer replaces the shared one used by every ToolStrip whose render mode follows
        ' ToolStripManager.
        ToolStripManager.Renderer = New MenuRenderer(table)

        ' 启用桌面合成时，将窗口边框扩展到整个客户区
        If AppSettings2._isCompositionEnabled Then

            ' The key colour is also the back colour, so every client pixel painted with it is
            ' drawn transparent and the extended frame shows through; controls in other colours
            ' stay opaque.
            Me.TransparencyKey = Color.FromArgb(255, 254, 253, 252)
            Me.BackColor = Me.TransparencyKey

            Me._margins.Left = -1
            Me._margins.Top = -1
            Me._margins.Right = -1
            Me._margins.Bottom = -1

            NativeHelpers.DwmExtendFrameIntoClientArea(Me.Handle, _margins)

        End If

    End Sub

#End Region

#Region " 更新工具栏状态 "

    ''' <summary>
    ''' Runs on every Application.Idle. Undo is enabled while UndoIndex is 0 or more and redo while
    ''' entries exist after it: with three undo entries and UndoIndex 1 both are on, and at index 2
    ''' only undo remains. Save needs a dirty document and delete at least one resource.
    ''' </summary>
    Public Sub UpdateToolbarState(ByVal sender As Object, ByVal e As EventArgs)

        ' 启用用户可用的命令
        If _document IsNot Nothing Then
            ToolbarControl1.Items(11).Enabled = (_document.UndoIndex > -1)
            ToolbarControl1.Items(12).Enabled = ((_document.UndoList.Count - 1) > _document.UndoIndex)
        Else
            ToolbarControl1.Items(11).Enabled = False
            ToolbarControl1.Items(12).Enabled = False
        End If

        If _document IsNot Nothing AndAlso _document.IsDirty Then
            ToolbarControl1.Items(4).Enabled = True
        Else
            ToolbarControl1.Items(4).Enabled = False
        End If

        If _document IsNot Nothing AndAlso _document.ResCount > 0 Then
            ToolbarControl1.Items(8).Enabled = True
        Else
            ToolbarControl1.Items(8).Enabled = False
            ' With no resources the type box is re-enabled, which also switches btnSave back to
            ' add mode below.
            comboBoxAdd.Enabled = True
        End If

        ' btnSave's caption reflects the mode: a disabled type box means the pane updates the
        ' selected resource, an enabled one means it adds a new one.
        If Not comboBoxAdd.Enabled Then
            Me.btnSave.Text = "更新(&U)"
        Else
            Me.btnSave.Text = "保存(&S)"
        End If

        ' Panel 2 shows the resource count while a resource is current and the time of day
        ' otherwise.
        If _document IsNot Nothing AndAlso _document.Current IsNot Nothing Then
            StatusBarPanel2.Text = _document.ResCount.ToString()
        Else
            StatusBarPanel2.Text = Now.ToString("HH:mm")
        End If

        If _lastStatus = StatusBarPanel1.Text Then Exit Sub

        _lastStatus = StatusBarPanel1.Text
        ToolTips.SetToolTip(StatusBar1, _lastStatus)

    End Sub

#End Region

#Region " 灰度图片并叠加渐变 "

    ''' <summary>
    ''' Returns a new grey copy of image, optionally overlaid with a linear gradient between
    ''' transparent and the control colour. The ColorMatrix rows are input channels, so red, green
    ''' and blue each become 0.3R + 0.59G + 0.11B with alpha kept: pure red (255, 0, 0) gives 76.5
    ''' in every channel before rounding. The image argument itself is not modified despite being
    ''' ByRef.
    ''' </summary>
    Public Shared Function ToGrayscale(ByRef image As Image, _
        Optional ByVal gradientMode As Integer = -1, Optional ByVal reverse As Boolean = False) As Image
        Dim bitmap As New Bitmap(image)
        Dim attributes As New ImageAttributes
        Dim width As Integer = bitmap.Width
        Dim height As Integer = bitmap.Height
        Dim matrix As Single()() = {New Single() {0.3F, 0.3F, 0.3F, _
            0, 0}, New Single() {0.59F, 0.59F, 0.59F, 0, 0}, _
            New Single() {0.11F, 0.11F, 0.11F, 0, 0}, _
            New Single() {0, 0, 0, 1, 0}, _
            New Single() {0, 0, 0, 0, 1}}
        Dim colorMatrix As New ColorMatrix(matrix)
        Dim graphics As Graphics
        Dim gradientBrush As Drawing2D.LinearGradientBrush
        attributes.SetColorMatrix(colorMatrix)
        graphics = Graphics.FromImage(bitmap)
        ' The copy is drawn onto itself through the matrix, replacing each pixel with its grey
        ' value.
        graphics.DrawImage(bitmap, New Rectangle(0, 0, width, height), 0, 0, width, height, GraphicsUnit.Pixel, attributes)
        ' gradientMode -1 skips the overlay; other values are cast to LinearGradientMode, where 0
        ' is Horizontal and 3 BackwardDiagonal, and reverse swaps which end is transparent.
        If gradientMode > -1 Then
            If Not reverse Then
                gradientBrush = New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, width, height), Color.Transparent, SystemColors.Control, CType(gradientMode, Drawing2D.LinearGradientMode))
            Else
                gradientBrush = New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, width, height), SystemColors.Control, Color.Transparent, CType(gradientMode, Drawing2D.LinearGradientMode))
            End If
            graphics.FillRectangle(gradientBrush, New Rectangle(0, 0, width, height))
            gradientBrush.Dispose()
        End If
        graphics.Dispose()
        Return bitmap
    End Function

#End Region

#Region " 新建窗口 "

    ''' <summary>
    ''' Starts another copy of this executable with no arguments; frmMain_Closing later sees that
    ''' process when deciding whether to keep registry settings.
    ''' </summary>
    Private Sub tsmiNewWindow_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' 启动程序的新实例
        Try
            Process.Start(GetType(frmMain).Assembly.Location)
            Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString(), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

#Region " 撤销 - 重做 "

    ''' <summary>
    ''' Undo returns the descriptor of the entry it reverted; after the grid is rebuilt from the
    ''' document, that resource's row is looked up by its category label and name and selected.
    ''' </summary>
    Private Sub tsmiUndo_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim descriptor As ResourcePropertyDescriptor = DirectCast(_document.Undo(), ResourcePropertyDescriptor)
        PropertyGrid1.SelectedObject = _document
        Me.FindRootGridItem(PropertyGrid1.SelectedGridItem)
        _rootGridItem.GridItems.Item(descriptor.Category).GridItems.Item(descriptor.Name).Select()
    End Sub

    ''' <summary>
    ''' Redo only rebuilds the grid; no row is reselected.
    ''' </summary>
    Private Sub tsmiRedo_Click(ByVal sender As Object, ByVal e As EventArgs)
        _document.Redo()
        PropertyGrid1.SelectedObject = _document
    End Sub

#End Region

#Region " 工具栏按钮的处理程序 "

    ' 打开一个文件
    Private Sub _openButton_ButtonClick(ByVal sender As [Object], ByVal e As EventArgs)
        ' FileName is cleared so the dialog doesn't propose the last file; only a successful load
        ' is added to the recent list.
        OpenDialog.FileName = ""
        OpenDialog.DefaultExt = "resources"
        If OpenDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If Me.LoadFile(OpenDialog.FileName) Then Me.AddMRU(OpenDialog.FileName)
        End If
    End Sub

    ' 关闭一个文件
    Private Sub tsmiClose_Click(ByVal sender As [Object], ByVal e As EventArgs)
        ' 只有在有打开文件时才能关闭
        If _document IsNot Nothing Then
            ClearDocument()
        End If
    End Sub

    ' 保存文件
    Private Sub tsmiSave_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Errors are reported inside SaveFile, so the result isn't needed here.
        Me.SaveFile(False)
    End Sub

    ' 另存为
    Private Sub tsmiSaveAs_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.SaveFile(True)
    End Sub

    ' 显示添加窗格
    Private Sub tsmiAdd_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Shows the add pane in place of the image list and enables the type box, which puts
        ' btnSave into add mode.
        GroupBox1.BringToFront()
        GroupBox1.Visible = True
        lvImageList.Visible = False
        txtName.Text = ""
        ValidationErrors.SetError(txtName, "")
        txtData.Text = ""
        txtComment.Text = ""
        comboBoxAdd.Enabled = True
        txtName.[Select]()
    End Sub

    ' 删除资源
    Private Sub tsmiDelete_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The selected row's category and item index are found before deleting, since the rebuilt
        ' grid no longer contains it, and the row above in the same category is selected
        ' afterwards. A first row has nothing above, and a category that vanished makes the Item
        ' lookup throw, which the Try ignores.
        Dim categoryIndex As Integer
        Dim itemIndex As Integer
        ' 删除仅在有资源存在时可用
        If PropertyGrid1.SelectedGridItem IsNot Nothing Then
            PreviewBox.Image = Nothing
            Me.FindPropertyGridItem(PropertyGrid1.SelectedGridItem.Label.ToLower(), categoryIndex, itemIndex)
            _document.Delete(PropertyGrid1.SelectedGridItem.PropertyDescriptor)
            PropertyGrid1.SelectedObject = _document
            Try
                ' 选择上一个项目
                If itemIndex > 0 Then
                    _rootGridItem.GridItems.Item(categoryIndex).GridItems.Item((itemIndex - 1)).[Select]()
                End If
                PropertyGrid1.Focus()
            Catch
            End Try
            ' When the last resource is gone the pane is reset to an empty Bitmap entry ready for
            ' a new resource.
            If _document.ResCount = 0 Then
                txtName.Text = ""
                Me.ValidationErrors.SetError(txtName, "")
                txtData.Text = ""
                Me.ValidationErrors.SetError(txtData, "")
                txtComment.Text = ""
                GroupBox1.BringToFront()
                GroupBox1.Visible = True
                lvImageList.Visible = False
                comboBoxAdd.SelectedIndex = 0
            End If
        End If
    End Sub

    ' 导出当前选定的资源
    Private Sub tsmiExport_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Bitmaps, icons and cursors go through ExportImage; image streams open the GIF and PNG
        ' menu at the mouse position; other types export nothing.
        Select Case _document.Current.Category
            Case "Bitmap", "Icon", "Cursor"
                Me.ExportImage()
            Case "ImageListStreamer"
                ContextMenu2.Show(New Point(System.Windows.Forms.Cursor.Position.X, System.Windows.Forms.Cursor.Position.Y))
            Case Else
        End Select
    End Sub

    ' 导出到 GIF
    Private Sub miExportGIF_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miExportGIF.Click
        ' Writes every image of the selected image stream, or of the first item when none is
        ' selected, as a GIF named after the item text before its first dot plus the image number:
        ' ImageList1.ImageStream with three images gives ImageList10.gif, ImageList11.gif and
        ' ImageList12.gif. MakeTransparent without arguments makes the bottom-left pixel's colour
        ' transparent.
        If FolderDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            If lvImageList.Items.Count = 0 Then
                Exit Sub
            End If
            If lvImageList.SelectedItems.Count = 0 Then
                ' 没有选择任何项目，因此选择第一个
                lvImageList.Items(0).Selected = True
            End If
            ' 保存上次使用的目录
            SaveSetting(AppSettings2._resourceName, "设置", "LastFolder", FolderDialog.SelectedPath)
            Try
                ' 使用图像列表检索图像
                TempImages.ImageStream = CType(lvImageList.SelectedItems(0).Tag, ImageListStreamer)
                For i As Integer = 0 To TempImages.Images.Count - 1
                    Dim bitmap As Bitmap = CType(TempImages.Images(i), Bitmap)
                    bitmap.MakeTransparent()
                    Dim gifEncoder As New GifConverter()
                    gifEncoder.SaveAsGif(FolderDialog.SelectedPath & Path.DirectorySeparatorChar & lvImageList.SelectedItems(0).Text.Split(CChar("."))(0) & CStr(i) & ".gif", bitmap, 256, True)
                Next
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), _
                    "导出错误", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ' 导出到 PNG
    Private Sub miExportPNG_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miExportPNG.Click
        ' Same item choice, naming and transparency steps as the GIF export, written as PNG
        ' through Bitmap.Save.
        If FolderDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            If lvImageList.Items.Count = 0 Then
                Exit Sub
            End If
            If lvImageList.SelectedItems.Count = 0 Then
                lvImageList.Items(0).Selected = True
            End If
            SaveSetting(AppSettings2._resourceName, "设置", "LastFolder", FolderDialog.SelectedPath)
            Try
                TempImages.ImageStream = CType(lvImageList.SelectedItems(0).Tag, ImageListStreamer)
                For i As Integer = 0 To TempImages.Images.Count - 1
                    Dim bitmap As Bitmap = CType(TempImages.Images(i), Bitmap)
                    bitmap.MakeTransparent()
                    bitmap.Save(FolderDialog.SelectedPath & Path.DirectorySeparatorChar & lvImageList.SelectedItems(0).Text.Split(CChar("."))(0) & CStr(i) & ".png", ImageFormat.Png)
                Next
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), _
                    "导出错误", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ' 重置窗体布局为默认值
    Private Sub tsmiReset_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmiReset.Click
        ' Deleting the saved Left and Width brings back both sentinels in LoadWindowPosition, so
        ' the form returns to 500×600 centred under the mouse; Top and Height stay stored but
        ' aren't read then. Maximize is saved as False because the state has just been set to
        ' Normal.
        If MessageBox.Show("你确定你要还原环境的默认窗口布局？", _
            Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
            Exit Sub
        End If

        Me.WindowState = FormWindowState.Normal
        SaveSetting(AppSettings2._resourceName, "设置", "Maximize", (Me.WindowState = FormWindowState.Maximized).ToString)
        Try
            ' DeleteSetting throws when the value doesn't exist, so each deletion is guarded on
            ' its own.
            DeleteSetting(AppSettings2._resourceName, "设置", "Left")
        Catch
        End Try
        Try
            DeleteSetting(AppSettings2._resourceName, "设置", "Width")
        Catch
        End Try

        LoadWindowPosition()
    End Sub

#Region " 关于对话框 "

    ''' <summary>
    ''' Shows the about dialog centred over this form and, if the stored license code changed while
    ''' it was open, refreshes the title and the licence-dependent translation controls. TopMost is
    ''' lifted while the dialog is open and restored afterwards.
    ''' </summary>
    Private Sub tsmiAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmiAbout.Click

        ' 保存现有的许可证代码
        Dim LicenseCode As String = GetSetting(AppSettings2._resourceName, "设置", "LicenseCode", "")

        Dim wasTopMost As Boolean
        ' 暂时取消置顶，使关于对话框可见
        If Me.TopMost Then
            wasTopMost = True
            Me.TopMost = False
        End If

        Dim aboutForm As New frmAbout( _
                False, _
                GetType(frmMain).Assembly.GetName().Version.ToString, _
                True, _
                False)

        ' 相对于本窗体居中
        If Me.Visible AndAlso Me.WindowState <> FormWindowState.Minimized Then
            ' The dialog is centred by halving the size difference: a 600-wide form at X 100 and a
            ' 400-wide dialog give X = 100 + 100 = 200.
            aboutForm.Location = New Point( _
                CInt(Me.Location.X + (Me.Width - aboutForm.Width) / 2), _
                CInt(Me.Location.Y + (Me.Height - aboutForm.Height) / 2))
        Else
            aboutForm.StartPosition = FormStartPosition.CenterScreen
        End If

        ' 显示关于对话框
        aboutForm.ShowDialog()
        If wasTopMost Then
            Me.TopMost = True
        End If

        ' 如果许可证代码已更改，则更新标题和界面
        If LicenseCode <> GetSetting(AppSettings2._resourceName, "设置", "LicenseCode", "") Then
            UpdateTitle()
            ' Calling the type box handler with Nothing re-evaluates Button1 and the language
            ' boxes against IsLicensed.
            comboBoxAdd_SelectedIndexChanged(Me, Nothing)
        End If

    End Sub

#End Region

    ''' <summary>
    ''' A failure to start the browser is shown as an information message.
    ''' </summary>
    Private Sub tsmiUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmiUpdate.Click
        ' 在默认浏览器中打开链接
        Try
            Process.Start("http://www.resource-editor.example/")
            Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString(), _
           Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub tsmiFeedback_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmiFeedback.Click
        ' 在默认浏览器中打开链接
        Try
            Process.Start("http://www.resource-editor.example/Donate.htm?d=8")
            Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString(), _
           Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

#Region " 转到标签 "

    ''' <summary>
    ''' Fills the category box with 所有分类 at index 0 followed by every category label, then shows the
    ''' dialog repeatedly until a match is selected or the dialog closes without OK. Whole-word mode
    ''' needs the label to equal the text, otherwise a Like *text* test decides; case mode compares
    ''' as typed, otherwise both sides are lowered first.
    ''' </summary>
    Private Sub tsmiGotoLabel_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim gotoDialog As New GotoLabel
        Me.FindRootGridItem(PropertyGrid1.SelectedGridItem)
        gotoDialog.ComboBox1.Items.Clear()
        gotoDialog.ComboBox1.Items.Add("所有分类")
        gotoDialog.ComboBox1.SelectedIndex = 0
        If Not _rootGridItem Is Nothing Then
            For Each categoryItem As GridItem In _rootGridItem.GridItems
                gotoDialog.ComboBox1.Items.Add(categoryItem.Label.ToString)
            Next

            While gotoDialog.ShowDialog = DialogResult.OK
                Dim found As Boolean = False
                Dim categoryIndex As Integer
                Dim itemIndex As Integer
                Dim i As Integer
                ' A chosen category is looked up by its label and only its rows are searched;
                ' index 0 searches every category in order and stops at the first hit.
                If gotoDialog.ComboBox1.SelectedIndex <> 0 Then
                    For i = 0 To _rootGridItem.GridItems.Item(gotoDialog.ComboBox1.SelectedItem.ToString).GridItems.Count - 1
                        If gotoDialog.cbWhole.Checked Then
                            If gotoDialog.cbCase.Checked Then
                                If _rootGridItem.GridItems.Item(gotoDialog.ComboBox1.SelectedItem.ToString).GridItems.Item(i).Label.Equals(gotoDialog.TextBox1.Text.Trim) Then
                                    _rootGridItem.GridItems.Item(gotoDialog.ComboBox1.SelectedItem.ToString).GridItems.Item(i).[Select]()
                                    found = True
                                    Exit For
                                End If
                            Else
                                If _rootGridItem.GridItems.Item(gotoDialog.ComboBox1.SelectedItem.ToString).GridItems.Item(i).Label.ToLower.Equals(gotoDialog.TextBox1.Text.Trim.ToLower) Then
                                    _rootGridItem.GridItems.Item(gotoDialog.ComboBox1.SelectedItem.ToString).GridItems.Item(i).[Select]()
                                    found = True
                                    Exit For
                                End If
                            End If
                        Else
                            If gotoDialog.cbCase.Checked Then
                                If _rootGridItem.GridItems.Item(gotoDialog.ComboBox1.SelectedItem.ToString).GridItems.Item(i).Label Like "*" & gotoDialog.TextBox1.Text.Trim & "*" Then
                                    _rootGridItem.GridItems.Item(gotoDialog.ComboBox1.SelectedItem.ToString).GridItems.Item(i).[Select]()
                                    found = True
                                    Exit For
                                End If
                            Else
                                If _rootGridItem.GridItems.Item(gotoDialog.ComboBox1.SelectedItem.ToString).GridItems.Item(i).Label.ToLower Like "*" & gotoDialog.TextBox1.Text.Trim.ToLower & "*" Then
                                    _rootGridItem.GridItems.Item(gotoDialog.ComboBox1.SelectedItem.ToString).GridItems.Item(i).[Select]()
                                    found = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                Else
                    ' Exit For inside the item loop leaves only that loop; the found check after
                    ' it ends the category loop as well.
                    For categoryIndex = 0 To _rootGridItem.GridItems.Count - 1
                        For itemIndex = 0 To _rootGridItem.GridItems.Item(categoryIndex).GridItems.Count - 1
                            If gotoDialog.cbWhole.Checked Then
                                If gotoDialog.cbCase.Checked Then
                                    If _rootGridItem.GridItems.Item(categoryIndex).GridItems.Item(itemIndex).Label.Equals(gotoDialog.TextBox1.Text.Trim) Then
                                        _rootGridItem.GridItems.Item(categoryIndex).GridItems.Item(itemIndex).[Select]()
                                        found = True
                                        Exit For
                                    End If
                                Else
                                    If _rootGridItem.GridItems.Item(categoryIndex).GridItems.Item(itemIndex).Label.ToLower.Equals(gotoDialog.TextBox1.Text.Trim.ToLower) Then
                                        _rootGridItem.GridItems.Item(categoryIndex).GridItems.Item(itemIndex).[Select]()
                                        found = True
                                        Exit For
                                    End If
                                End If
                            Else
                                If gotoDialog.cbCase.Checked Then
                                    If _rootGridItem.GridItems.Item(categoryIndex).GridItems.Item(itemIndex).Label Like "*" & gotoDialog.TextBox1.Text.Trim & "*" Then
                                        _rootGridItem.GridItems.Item(categoryIndex).GridItems.Item(itemIndex).[Select]()
                                        found = True
                                        Exit For
                                    End If
                                Else
                                    If _rootGridItem.GridItems.Item(categoryIndex).GridItems.Item(itemIndex).Label.ToLower Like "*" & gotoDialog.TextBox1.Text.Trim.ToLower & "*" Then
                                        _rootGridItem.GridItems.Item(categoryIndex).GridItems.Item(itemIndex).[Select]()
                                        found = True
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                        If found Then Exit For ' 已经找到，停止查找
                    Next
                End If
                ' Without a match the same dialog object is shown again, so the previous text and
                ' options are still filled in.
                If found Then
                    PropertyGrid1.Focus()
                    Exit Sub
                End If
            End While
        End If

    End Sub

#End Region

#End Region

#Region " 导出图片 "

    ''' <summary>
    ''' Saves the current image resource as it appears in PreviewBox, so icons are written from
    ''' their bitmap conversion. The proposed file name is the resource name with invalid characters
    ''' replaced, and FilterIndex picks the format in filter order: 1 BMP, 2 GIF through
    ''' GifConverter, 3 JPEG at quality 90, 4 PNG, 5 TIFF.
    ''' </summary>
    Private Sub ExportImage()

        SaveDialog.Title = "另存为"
        SaveDialog.FileName = InvalidNameChars.Replace(_document.Current.Name, "_")
        SaveDialog.RestoreDirectory = True
        If _document.Current.Category <> "Cursor" Then
            SaveDialog.Filter = "Windows 位图 (*.bmp,*.dib)|*.bmp;*.dib;|GIF (*.gif)|*.gif;" & _
                "|JPEG (*.jpg,*.jpeg)|*.jpg;*.jpeg;" & _
                "|Portable Graphics PNG (*.png)|*.png;" & _
                "|TIFF (*.tif, *.tiff)|*.tif;*.tiff;"
        Else
            SaveDialog.Filter = "Cursor (*.cur)|*.cur"
        End If

        If SaveDialog.ShowDialog() <> Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If

        If _document.Current.Category <> "Cursor" Then
            Select Case SaveDialog.FilterIndex
                Case 1
                    PreviewBox.Image.Save(SaveDialog.FileName, Imaging.ImageFormat.Bmp)
                Case 2
                    Dim gif As New GifConverter()
                    gif.SaveAsGif(SaveDialog.FileName, DirectCast(PreviewBox.Image, Bitmap), 256, False)
                Case 3
                    PreviewBox.Image.Save(SaveDialog.FileName, GetEncoderInfo(ImageFormat.Jpeg), GetEncoderParams())
                Case 4
                    PreviewBox.Image.Save(SaveDialog.FileName, ImageFormat.Png)
                Case 5
                    PreviewBox.Image.Save(SaveDialog.FileName, ImageFormat.Tiff)
                Case Else
            End Select
        End If
    End Sub

    ''' <summary>
    ''' 压缩 JPEG 图片时使用的编码器参数。
    ''' </summary>
    ''' <remarks>压缩质量 90</remarks>
    Public Shared Function GetEncoderParams() As Imaging.EncoderParameters
        GetEncoderInfo(Imaging.ImageFormat.Jpeg)
        ' One parameter: JPEG quality 90, passed as a Long as the Quality encoder parameter
        ' requires.
        Dim paramsLocal As New Imaging.EncoderParameters(1)
        Dim paramLocal As New Imaging.EncoderParameter(Imaging.Encoder.Quality, 90L)
        paramsLocal.Param(0) = paramLocal
        Return paramsLocal
    End Function

    ''' <summary>
    ''' 获取给定图像格式的编码器信息
    ''' </summary>
    ''' <param name="imageFormat">要查找编码器的图像格式</param>
    ''' <returns>ImageCodecInfo</returns>
    Public Shared Function GetEncoderInfo(ByVal imageFormat As ImageFormat) As ImageCodecInfo
        ' Returns the first installed encoder whose FormatID equals the format's Guid, or Nothing
        ' when no encoder matches.
        Dim encoders() As ImageCodecInfo = ImageCodecInfo.GetImageEncoders()
        Dim encoder As ImageCodecInfo
        For Each encoder In encoders
            If encoder.FormatID.Equals(imageFormat.Guid) Then
                Return encoder
            End If
        Next
        Return Nothing
    End Function

#End Region

#Region " 列宽调整 "

    ''' <summary>
    ''' Keeps the first column filling the space the other columns leave, at least 150 pixels wide.
    ''' </summary>
    Private Sub lvImageList_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles lvImageList.Resize

        Me.ResizeColumn(Me.lvImageList, 0, 150)

    End Sub

    ''' <summary>
    ''' Widens columnIndex to take the horizontal space not used by the other columns, a scroll bar
    ''' and a 4-pixel margin. Tag caches the last list width handled so repeated events at the same
    ''' width do nothing, and Val reads an unset Tag as 0. Example: a 400-pixel list, 17-pixel
    ''' scroll bar and columns of 150 and 100 give 400 − (17 + 4 + 100) = 279 for column 0; results
    ''' below minWidth are raised to it.
    ''' </summary>
    Friend Sub ResizeColumn(ByVal listView As ListView, ByVal columnIndex As Integer, Optional ByVal minWidth As Integer = 150)

        Dim width As Integer

        listView.BeginUpdate()

        width = SystemInformation.VerticalScrollBarWidth + 4

        If Val(listView.Tag) <> listView.Width AndAlso _
            listView.Columns.Count > 0 AndAlso _
            listView.Columns.Count > columnIndex Then

            ' 保存列表视图的新宽度
            listView.Tag = listView.Width

            For i As Integer = 0 To listView.Columns.Count - 1
                width += listView.Columns.Item(i).Width
            Next

            width = CInt(listView.Tag) - (width - listView.Columns.Item(columnIndex).Width)

            If width < minWidth Then width = minWidth
            listView.Columns.Item(columnIndex).Width = width
        End If

        listView.EndUpdate()

    End Sub

#End Region

#Region " 清除以前打开的文件 "

    ''' <summary>
    ''' Resets the editor to an empty state: file buttons off, preview, fields and list cleared, add
    ''' pane shown, grid emptied and the document cleared and released. _fileName is emptied before
    ''' UpdateTitle so the title shows no file name.
    ''' </summary>
    Private Sub ClearDocument()

        ToolbarControl1.Items(4).Enabled = False
        ToolbarControl1.Items(5).Enabled = False
        ToolbarControl1.Items(8).Enabled = False
        ToolbarControl1.Items(9).Enabled = False
        ToolbarControl1.Items(14).Enabled = False

        ' 重置图片框
        PreviewBox.Image = Nothing

        StatusBarPanel1.Text = ""
        _fileName = ""
        txtName.Text = ""
        txtData.Text = ""
        txtComment.Text = ""

        Me.UpdateTitle()

        lvImageList.Items.Clear()
        lvImageList.Visible = False
        GroupBox1.BringToFront()
        GroupBox1.Visible = True
        PropertyGrid1.SelectedObjects = Nothing

        If _document IsNot Nothing Then
            _document.Clear()
            _document = Nothing
        End If

    End Sub

#End Region

#Region " 将资源写入 RESX 文件 "

    ''' <summary>
    ''' Close in Finally writes out and releases the file even when WriteResources throws; the
    ''' exception still propagates to SaveFile, which reports it.
    ''' </summary>
    Private Sub WriteResX(ByVal path As String)
        Dim writer As ResXResourceWriter = Nothing
        Try
            writer = New ResXResourceWriter(path)
            _document.WriteResources(writer)
        Finally
            If writer IsNot Nothing Then
                writer.Close()
            End If
        End Try
    End Sub

#End Region

#Region " 将资源写入二进制资源文件 "

    ''' <summary>
    ''' A ResourceWriter generates its output when closed, so Close in Finally both produces and
    ''' releases the file.
    ''' </summary>
    Private Sub WriteBinary(ByVal path As String)
        Dim writer As ResourceWriter = Nothing
        Try
            writer = New ResourceWriter(path)
            _document.WriteResources(writer)
        Finally
            If writer IsNot Nothing Then
                writer.Close()
            End If
        End Try
    End Sub

#End Region

#Region " 将资源写入 XML 文件 "

    ''' <summary>
    ''' Passing Nothing as the encoding makes XmlTextWriter write UTF-8; the writer is closed even
    ''' if writing fails.
    ''' </summary>
    Private Sub WriteXml(ByVal path As String, ByVal extension As String)
        Dim writer As XmlTextWriter = Nothing
        Try
            writer = New XmlTextWriter(path, Nothing)
            _document.WriteXml(writer, extension)
        Finally
            If writer IsNot Nothing Then
                writer.Close()
            End If
        End Try
    End Sub

#End Region

#Region " 打开 RESX 资源 "

    ''' <summary>
    ''' _extension is set before reading; the reader is closed in Finally while any exception from
    ''' reading goes on to LoadFile. ResourceDocument receives lvImageList along with the reader.
    ''' </summary>
    Private Sub OpenResX(ByVal path As String)
        Dim reader As ResXResourceReader = Nothing
        Try
            _extension = ".resx"
            reader = New ResXResourceReader(path)
            _document = New ResourceDocument(reader, lvImageList)
            PropertyGrid1.SelectedObject = _document
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try
    End Sub

#End Region

#Region " 打开二进制资源 "

    ''' <summary>
    ''' Same pattern as OpenResX for binary .resources files.
    ''' </summary>
    Private Sub OpenBinary(ByVal path As String)

        Dim reader As ResourceReader = Nothing
        Try
            _extension = ".resources"
            reader = New ResourceReader(path)
            _document = New ResourceDocument(reader, lvImageList)
            PropertyGrid1.SelectedObject = _document
        Finally
            ' 关闭资源读取器
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try
    End Sub

#End Region

#Region " 打开 XML 资源 "

    ''' <summary>
    ''' Reads Resource elements with Name, Type, Value and FileName attributes into the current
    ''' document, creating one when none exists. The root's Extension attribute sets _extension,
    ''' which LoadFile uses to name the file for saving. Empty Value or FileName attributes become
    ''' Nothing, and types other than Bitmap and Icon are loaded as String.
    ''' </summary>
    Private Sub OpenXml(ByVal path As String)
        Dim document As New XmlDocument
        ' 加载 XML 文档
        document.Load(path)
        ' 检索保存的文件扩展名
        _extension = document.DocumentElement.Attributes.GetNamedItem("Extension").Value.ToString()
        ' 检索资源节点
        Dim resourceNodes As XmlNodeList = document.DocumentElement.GetElementsByTagName("Resource")
        If _document Is Nothing Then
            _document = New ResourceDocument
        End If

        ' Errors in the loop, including a referenced file that doesn't exist, are shown here and
        ' not rethrown, so LoadFile still reports success and entries added before the failing one
        ' stay. Failures before this Try, such as a missing Extension attribute, reach LoadFile
        ' instead.
        Try

            For Each resourceNode As XmlNode In resourceNodes

                Dim name As String
                Dim typeName As String
                Dim value As String
                Dim resourceType As Type

                ' 读取名称、类型和值
                name = resourceNode.Attributes.GetNamedItem("Name").Value.ToString()
                typeName = resourceNode.Attributes.GetNamedItem("Type").Value.ToString()
                value = resourceNode.Attributes.GetNamedItem("Value").Value.ToString()
                ' 读取文件名
                path = resourceNode.Attributes.GetNamedItem("FileName").Value.ToString()
                If value.Length = 0 Then
                    value = Nothing
                End If
                If path.Length = 0 Then
                    path = Nothing
                End If

                ' 确定值类型
                If typeName = GetType(Bitmap).ToString Then
                    resourceType = GetType(Bitmap)
                ElseIf typeName = GetType(Icon).ToString Then
                    resourceType = GetType(Icon)
                Else
                    resourceType = GetType(String)
                End If

                ' 检查引用的文件是否存在
                If Not path Is Nothing Then
                    ' A referenced file must exist when the XML is loaded; an absent one stops the
                    ' load at that entry with an ApplicationException.
                    Dim fileInfo As New FileInfo(path)
                    If Not fileInfo.Exists Then
                        Throw New ApplicationException("无效的文件名称的图像")
                    End If
                End If

                ' 添加到当前的资源
                _document.Add(name, resourceType, path, value)
            Next

            ' Marks the freshly loaded document as unchanged.
            _document.IsDirty = False

            ' 更新属性网格
            PropertyGrid1.SelectedObject = _document

        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

#End Region

#Region " 查找根网格项 "

    ''' <summary>
    ''' Walks Parent links recursively and leaves _rootGridItem at the topmost item; a Nothing
    ''' argument sets it to Nothing, which callers test before indexing.
    ''' </summary>
    Private Sub FindRootGridItem(ByVal gridItem As GridItem)

        _rootGridItem = gridItem

        If gridItem IsNot Nothing AndAlso _
         gridItem.Parent IsNot Nothing Then
            FindRootGridItem(_rootGridItem.Parent)
        End If

    End Sub

#End Region

#Region " 保存文件 "

    ''' <summary>
    ''' Writes straight to _fileName when one is set and saveAs is False; otherwise it asks for a
    ''' name, preselecting filter 2 for an existing .RESX file and 1 for anything else, matching the
    ''' SaveDialog filter order from the constructor. Returns True after a write and False when the
    ''' dialog is cancelled or any exception occurs, which frmMain_Closing uses to keep the form
    ''' open.
    ''' </summary>
    Protected Function SaveFile(Optional ByVal saveAs As Boolean = False) As Boolean

        Try

            Dim extension As String

            ' 已有文件名且不是另存为时直接保存
            If _fileName <> "" AndAlso Not saveAs Then
                Me.WriteFile()
                Return True
            End If

            Dim fileInfo As FileInfo
            ' An empty or nonexistent _fileName, as for a new document, gets the .resources
            ' filter.
            If Not File.Exists(_fileName) Then
                SaveDialog.FilterIndex = 1
            Else
                fileInfo = New FileInfo(_fileName)
                extension = fileInfo.Extension.ToUpper
                If extension.Equals(".RESX") Then
                    SaveDialog.FilterIndex = 2
                Else
                    SaveDialog.FilterIndex = 1
                End If
            End If
            ' 提示用户输入文件名
            If SaveDialog.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                Return False
            End If

            ' The chosen name becomes the document's file name before writing, so later plain
            ' saves go to it.
            _fileName = SaveDialog.FileName
            StatusBarPanel1.Text = NativeHelpers.ToShortPath(_fileName)

            ' 保存这个文件
            Me.WriteFile()

            Return True

        Catch
            MessageBox.Show("无法写入此文件 ！", _
                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        Return False
    End Function

#End Region

#Region " 打开资源文件 "

    ''' <summary>
    ''' Opens path into a new document after clearing the current one, choosing the reader by
    ''' extension in any case: .RESX, .RESOURCES, or anything else parsed as XML. Returns True on
    ''' success; on any exception it shows the message, removes the path from the recent list and
    ''' returns False, which MRUMenuItem_Click uses to drop the menu item. Callers add a successful
    ''' path to the recent list themselves.
    ''' </summary>
    Public Function LoadFile(ByVal path As String) As Boolean

        Windows.Forms.Application.DoEvents()

        Me.Cursor = Cursors.WaitCursor
        Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Me.ClearDocument()

        ' Save as and go to label are enabled here because ClearDocument just turned them off.
        ToolbarControl1.Items(5).Enabled = True
        ToolbarControl1.Items(14).Enabled = True

        _fileName = path
        StatusBarPanel1.Text = NativeHelpers.ToShortPath(_fileName)
        Dim fileInfo As New FileInfo(path)

        Dim extension As String = fileInfo.Extension.ToUpper
        ' baseName drops only the last extension: Strings.en.xml gives Strings.en.
        Dim dotIndex As Integer = fileInfo.Name.LastIndexOf(".")
        Dim baseName As String = fileInfo.Name.Substring(0, If(dotIndex < 0, fileInfo.Name.Length, dotIndex))

        Try

            ' Only .resX files get lblComment and txtComment, and comboBoxAdd_SelectedIndexChanged
            ' hides the translation controls while lblComment is visible.
            If extension.Equals(".RESX") Then

                ' 显示列表视图
                lvImageList.Visible = True
                lblComment.Visible = True
                txtComment.Visible = True
                lblComment2.Visible = False
                Me.OpenResX(path)

            Else

                lvImageList.Visible = False
                lblComment.Visible = False
                txtComment.Visible = False
                lblComment2.Visible = False
                ' Non-.resources input is parsed as XML and _fileName becomes the same folder and
                ' base name with the stored extension: C:\r\Strings.xml with Extension .resx
                ' becomes C:\r\Strings.resx, so a plain save writes a resource file instead of the
                ' XML.
                If extension.Equals(".RESOURCES") Then
                    Me.OpenBinary(path)
                Else
                    ' 作为 XML 资源文件打开
                    Me.OpenXml(path)
                    ' 使用保存的扩展名作为新文件名
                    _fileName = fileInfo.DirectoryName & "\" & baseName & _extension
                End If
            End If

            Me.UpdateTitle()

            ' Re-running the type box handler updates field visibility for the new comment-field
            ' state.
            comboBoxAdd_SelectedIndexChanged(Me, Nothing)

            Me.Cursor = Cursors.Default
            Windows.Forms.Cursor.Current = Cursors.Default
            Return True

        Catch exception As Exception
            MessageBox.Show(Me, exception.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' 从 MRU 列表删除此文件
            Me.RemoveMRU(path)

            Me.Cursor = Cursors.Default
            Windows.Forms.Cursor.Current = Cursors.Default
            Return False
        End Try

    End Function

#End Region

#Region " 写入资源文件 "

    ''' <summary>
    ''' Any extension other than .RESX, in any case, is written as a binary resource file, including
    ''' names without an extension. After the write the file is passed to AddMRU and the title
    ''' refreshed, which now finds the file on disk.
    ''' </summary>
    Private Sub WriteFile()
        Dim fileInfo As New FileInfo(_fileName)
        Dim extension As String = fileInfo.Extension.ToUpper
        If Not extension.Equals(".RESX") Then
            Me.WriteBinary(_fileName)
        Else
            Me.WriteResX(_fileName)
        End If

        ' 更新 MRU 列表
        Me.AddMRU(_fileName)

        Me.UpdateTitle()

    End Sub

#End Region

#Region " 更新标题栏 "

    ''' <summary>
    ''' The title shows the file name only when _fileName names an existing file, so unsaved new
    ''' documents and a cleared editor get the generic title; the bracketed text depends on
    ''' LicenseManager.IsLicensed.
    ''' </summary>
    Friend Sub UpdateTitle()

        If File.Exists(_fileName) Then
            Me.Text = AppSettings2._resourceTitle & " " & AppSettings.Version & " (" & IIf(LicenseManager.IsLicensed, "商业", "汉化:示例译者").ToString & ") - " & Path.GetFileName(_fileName)
        Else
            Me.Text = AppSettings2._resourceTitle & " " & AppSettings.Version & " (" & IIf(LicenseManager.IsLicensed, "商业", "汉化:示例译者").ToString & " QQ-123456789)"
        End If

    End Sub

#End Region

#Region " 深度复制 "

    ''' <summary>
    ''' Copies an object graph by serializing it with BinaryFormatter into memory and reading it
    ''' back, so source and everything it references must be serializable or Serialize throws.
    ''' AddResource uses it to give a list item its own copy of an image stream.
    ''' </summary>
    Public Function DeepClone(ByVal source As Object) As Object

        Dim stream As New MemoryStream(1000)
        Dim formatter As New BinaryFormatter

        formatter.Serialize(stream, source)
        stream.Seek(0, SeekOrigin.Begin)
        Dim result As Object = formatter.Deserialize(stream)
        stream.Close()

        Return result

    End Function

#End Region

#Region " 添加资源 "

    ''' <summary>
    ''' Adds one resource, creating the document on first use. Finally then rebuilds the grid and
    ''' selects the new row by category and name, and it also runs after both Exit Sub statements. A
    ''' Nothing value uses the three-argument Add with the comment; any exception while adding is
    ''' reported as a duplicate name.
    ''' </summary>
    Private Sub AddResource(ByVal name As String, ByVal resourceType As Type, ByVal comment As String, Optional ByVal value As Object = Nothing)

        If _document Is Nothing Then _document = New ResourceDocument

        Try
            If value Is Nothing Then
                _document.Add(name, resourceType, comment)
                Exit Sub
            End If

            Dim typeName As String = value.GetType.Name

            ' For image streams the selected list item also receives a deep copy as its Tag, which
            ' the export and edit actions read from.
            If typeName = "ImageListStreamer" AndAlso lvImageList.SelectedItems.Count > 0 Then
                ' 将图像列表流的副本保存到选中的 ListView 项
                lvImageList.SelectedItems.Item(0).Tag = Me.DeepClone(value)
            End If

            ' 添加新的资源
            _document.Add(name, resourceType, value, comment)

            Exit Sub
        Catch
            MessageBox.Show("资源名称必须是唯一的 ！", _
                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' 更新属性网格
            PropertyGrid1.SelectedObject = _document

            ' 重新选择当前项目
            Me.FindRootGridItem(PropertyGrid1.SelectedGridItem)
            ' The row is found with resourceType.Name, such as Bitmap or ImageListStreamer, so the
            ' category label must equal the type's short name.
            _rootGridItem.GridItems.Item(resourceType.Name).GridItems.Item(name).[Select]()
        End Try

    End Sub

#End Region

#Region " 读取图像列表的透明色 "

    ''' <summary>
    ''' Looks for a source file beside the open resource file and reads the TransparentColor
    ''' assignment of the selected image list from it. Candidates are tried in order:
    ''' Name.Designer.vb, Name.Designer.cs, Name.vb and Name.cs. The colour goes into
    ''' TempImages.TransparentColor, which lvImageList_DoubleClick copies into the list it edits;
    ''' text that can't be parsed leaves it unchanged.
    ''' </summary>
    Private Sub ReadTransparentColor()

        If Not File.Exists(_fileName) Then
            Exit Sub
        End If

        ' Only list items whose text contains a dot are handled, because the image list name is
        ' the text before the first dot: ImageList1.ImageStream gives ImageList1.
        If lvImageList.SelectedItems(0).Text.IndexOf("."c) = -1 Then
            Exit Sub
        End If

        Dim sourcePath As String _
           = Path.GetDirectoryName(_fileName) _
           & Path.DirectorySeparatorChar _
           & Path.GetFileNameWithoutExtension(_fileName)
        If Not File.Exists(sourcePath & ".Designer.vb") Then
            If Not File.Exists(sourcePath & ".Designer.cs") Then
                If File.Exists(sourcePath & ".vb") Then
                    sourcePath &= ".vb"
                ElseIf File.Exists(sourcePath & ".cs") Then
                    sourcePath &= ".cs"
                Else
                    sourcePath = ""
                End If
            Else
                sourcePath &= ".Designer.cs"
            End If
        Else
            sourcePath &= ".Designer.vb"
        End If

        If sourcePath <> "" Then
            Dim reader As New StreamReader(sourcePath, System.Text.Encoding.Default)
            Dim lineEnd As Integer
            Dim source As String
            Dim index As Integer

            source = reader.ReadToEnd()
            reader.Close()

            Dim imageName As String _
                = lvImageList.SelectedItems(0).Text.Substring(0, lvImageList.SelectedItems(0).Text.IndexOf("."c))
            Dim searchText As String = ""

            If sourcePath.EndsWith(".vb") Then

                searchText = "Me." & imageName & ".TransparentColor = System.Drawing.Color.FromArgb("
                index = source.IndexOf(searchText)
                If index <= 0 Then
                    ' The fallback accepts a named colour: for a line ending in Color.Magenta the
                    ' slice after the prefix is Color.Magenta, parts(1) is Magenta and is parsed
                    ' as KnownColor.Magenta. A name that isn't a KnownColor throws and is ignored,
                    ' and slices of 40 characters or more are skipped.
                    searchText = "Me." & imageName & ".TransparentColor = System.Drawing."
                    index = source.IndexOf(searchText)
                    If index > 0 Then
                        index += searchText.Length
                        ' VB designer lines end at a carriage return, so the slice stops there;
                        ' the C# branch below stops at a semicolon instead.
                        lineEnd = source.IndexOf(ControlChars.Cr, index)
                        If lineEnd > 0 AndAlso _
                            (lineEnd - index) < 40 Then
                            ' 已知颜色，例如 System.Drawing.Color.Magenta
                            Try
                                Dim parts As String() = source.Substring(index, (lineEnd - index)).Split(CChar("."))
                                TempImages.TransparentColor = Color.FromKnownColor(CType([Enum].Parse(GetType(KnownColor), parts(1)), KnownColor))
                            Catch
                            End Try
                        End If
                    End If
                Else

                    index += searchText.Length
                    lineEnd = source.IndexOf(ControlChars.Cr, index)
                    If lineEnd > 0 AndAlso _
                        (lineEnd - index) < 120 Then

                        ' 颜色分量，例如 FromArgb(CType(CType(255, Byte), Integer), ...)
                        Try
                            ' Splitting on parentheses and commas leaves the numbers among words
                            ' such as CType and Byte; numeric tokens are packed to the front, so
                            ' CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer),
                            ' CType(CType(255, Byte), Integer)) yields 255, 0, 255, and the first
                            ' three become red, green and blue.
                            Dim values() As String _
                                 = source.Substring(index, (lineEnd - index)).Split(New Char() {"("c, ")"c, ","c})
                            Dim count As Integer = 0

                            For i As Integer = 0 To values.Length - 1
                                If IsNumeric(values(i)) Then
                                    values(count) = values(i)
                                    count += 1
                                End If
                            Next i
                            TempImages.TransparentColor = Color.FromArgb(CByte(values(0)), CByte(values(1)), CByte(values(2)))
                        Catch
                        End Try
                    End If
                End If
            ElseIf sourcePath.EndsWith(".cs") Then
                ' The C# branch repeats the two patterns with this. in place of Me., allowing up
                ' to 80 characters for the FromArgb arguments.
                searchText = "this." & imageName & ".TransparentColor = System.Drawing.Color.FromArgb("
                index = source.IndexOf(searchText)
                If index <= 0 Then

                    searchText = "this." & imageName & ".TransparentColor = System.Drawing."
                    index = source.IndexOf(searchText)
                    If index > 0 Then
                        index += searchText.Length
                        lineEnd = source.IndexOf(";"c, index)
                        If lineEnd > 0 AndAlso _
                            (lineEnd - index) < 40 Then
                            ' 已知颜色，例如 System.Drawing.Color.Magenta
                            Try
                                Dim parts As String() = source.Substring(index, (lineEnd - index)).Split(CChar("."))
                                TempImages.TransparentColor = Color.FromKnownColor(CType([Enum].Parse(GetType(KnownColor), parts(1)), KnownColor))
                            Catch
                            End Try
                        End If
                    End If
                Else
                    index += searchText.Length
                    lineEnd = source.IndexOf(";"c, index)
                    If lineEnd > 0 AndAlso _
                        (lineEnd - index) < 80 Then
                        ' 颜色分量，例如 FromArgb(((int)(((byte)(255)))), ...)
                        Try
                            ' C# casts such as ((int)(((byte)(255)))) split the same way, leaving
                            ' one numeric token per component.
                            Dim values() As String _
                                 = source.Substring(index, (lineEnd - index)).Split(New Char() {"("c, ")"c, ","c})
                            Dim count As Integer = 0

                            For i As Integer = 0 To values.Length - 1
                                If IsNumeric(values(i)) Then
                                    values(count) = values(i)
                                    count += 1
                                End If
                            Next i
                            TempImages.TransparentColor = Color.FromArgb(CByte(values(0)), CByte(values(1)), CByte(values(2)))
                        Catch
                        End Try
                    End If
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Each click re-reads the transparent colour for the clicked item, ahead of a double-click
    ''' edit that uses it.
    ''' </summary>
    Private Sub lvImageList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvImageList.Click
        ReadTransparentColor()
    End Sub

#End Region

#Region " 编辑图像列表 "

    ''' <summary>
    ''' Opens the selected image stream in an image list editor and replaces the resource with the
    ''' edited result under the same name. Images, keys, size, colour depth and transparent colour
    ''' are copied into an ImageList created through a designer host, and that list is what the
    ''' editor's PropertyGrid edits.
    ''' </summary>
    Private Sub lvImageList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvImageList.DoubleClick

        Me.Cursor = Cursors.WaitCursor
        Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' 从列表项获取当前图像流
        TempImages.ImageStream = Nothing
        TempImages.ImageStream = CType(lvImageList.SelectedItems(0).Tag, ImageListStreamer)

        ' 创建图像列表编辑对话框
        Dim imageListEditor As New frmImageList
        imageListEditor.Text = lvImageList.SelectedItems(0).Text.Split(CChar("."))(0)

        ' 在设计器宿主中创建要编辑的图像列表
        Dim services As New ServiceContainer
        ' CreateComponent creates both components inside the host, so they are sited there rather
        ' than being free-standing objects.
        Dim designerHost As IDesignerHost = _
            New DesignSelection.DesignHost(services)
        Dim hostForm As Form = DirectCast(designerHost.CreateComponent(GetType(Form), "Form1"), Form)
        _editImages = DirectCast(designerHost.CreateComponent(GetType(ImageList), "ImageList1"), ImageList)

        ' 复制图片
        _editImages.Images.Clear()
        _editImages.ColorDepth = TempImages.ColorDepth
        _editImages.ImageSize = TempImages.ImageSize
        _editImages.TransparentColor = TempImages.TransparentColor
        For i As Integer = 0 To TempImages.Images.Count - 1
            _editImages.Images.Add(TempImages.Images(i))
            ' Keys are copied by position, so image i keeps the name it had in the stream.
            _editImages.Images.SetKeyName(i, TempImages.Images.Keys.Item(i))
        Next

        imageListEditor.PropertyGrid1.SelectedObject = Nothing
        imageListEditor.PropertyGrid1.SelectedObject = _editImages
        Me.Cursor = Cursors.Default
        Windows.Forms.Cursor.Current = Cursors.Default

        ' 显示编辑器
        imageListEditor.ShowDialog()

        ' 用编辑后的图像流替换当前条目
        Dim editedImages As ImageList = DirectCast(imageListEditor.PropertyGrid1.SelectedObject, ImageList)
        Dim editedStream As ImageListStreamer = editedImages.ImageStream
        ' Mono 的图像流只引用图像集合，其 images 与 image_size 字段为空，无法序列化
        Dim imagesField As FieldInfo = GetType(ImageListStreamer).GetField("images", BindingFlags.NonPublic Or BindingFlags.Instance)
        If imagesField IsNot Nothing AndAlso editedStream IsNot Nothing Then
            imagesField.SetValue(editedStream, editedImages.Images.Cast(Of Image).ToArray())
            GetType(ImageListStreamer).GetField("image_size", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(editedStream, editedImages.ImageSize)
        End If
        ' The selection handler is detached while the old entry is deleted and re-added, because
        ' AddResource rebuilds the grid and selects the new row, which would otherwise run
        ' PropertyGrid1_SelectedGridItemChanged and change the pane and _currentValue mid-update.
        RemoveHandler PropertyGrid1.SelectedGridItemChanged, AddressOf PropertyGrid1_SelectedGridItemChanged
        ' Deleting by the list item text and re-adding with the same text keeps the resource name;
        ' AddResource also stores a deep copy of the edited stream on the selected list item.
        _document.Delete(lvImageList.SelectedItems(0).Text)
        Me.AddResource( _
            lvImageList.SelectedItems(0).Text, _
            GetType(ImageListStreamer), _
            "", _
            editedStream)
        AddHandler PropertyGrid1.SelectedGridItemChanged, AddressOf PropertyGrid1_SelectedGridItemChanged
        PropertyGrid1.SelectedObject = _document

    End Sub

#End Region

#Region " 选择数据文件 "

    ''' <summary>
    ''' Picks a data file for the chosen type: cursors (index 4) see .cur files, the pinned buffer
    ''' type (index 5) sees every file, and other types see image files. Afterwards a data path
    ''' ending in .ico or .icon switches the type box to Icon, even when the path was typed and the
    ''' dialog cancelled.
    ''' </summary>
    Private Sub imgButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles imgButton.Click

        OpenDialog.DefaultExt = "bmp"
        Select Case comboBoxAdd.SelectedIndex
            Case 4
                OpenDialog.Filter = "光标文件(*.cur)|*.cur"
            Case 5
                OpenDialog.Filter = "所有文件 (*.*)|*.*"
            Case Else
                OpenDialog.Filter = "所有图像文件(*.bmp,*.gif,*.ico,*.jpg,*.png,*.tif,*.emf,*.wmf)|*.bmp;*.gif;*.ico;*.jpg;*.jpeg;*.png;*.tif;*.tiff;*.emf;*.wmf" & _
                    "|Windows 位图 (*.bmp,*.dib)|*.bmp;*.dib;" & _
                    "|CompuServe GIF (*.gif)|*.gif;" & _
                    "|JPEG 图像 (*.jpg,*.jpeg)|*.jpg;*.jpeg;" & _
                    "|Portable Network Graphics (*.png)|*.png;" & _
                    "|标记图像文件 (*.tif, *.tiff)|*.tif;*.tiff;"
        End Select
        If OpenDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtData.Text = OpenDialog.FileName
        End If

        ' 图标文件切换到图标类型
        Select Case System.IO.Path.GetExtension(txtData.Text).ToUpper
            Case ".ICO", ".ICON"
                comboBoxAdd.SelectedIndex = 1
        End Select

        btnSave.Focus()
    End Sub

#End Region

#Region " 保存按钮处理程序 "

    ''' <summary>
    ''' Adds a new resource or, when comboBoxAdd is disabled, replaces the selected one: the old
    ''' entry is deleted by name and its descriptor updated before the new value is added. txtData
    ''' is read as a file path for Bitmap, Icon and Cursor and as text for String, while image
    ''' streams and other types use _currentValue. Errors while building or adding are ignored, and
    ''' the pane is then set to match the current resource's category.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click

        Dim resourceType As Type
        Dim name, comment, data As String

        ' An empty name only shows the validation error; e is Nothing here, which
        ' txtName_Validating doesn't use.
        If txtName.Text.Trim.Length = 0 Then
            txtName_Validating(Me, Nothing)
            Exit Sub
        End If

        ' Bitmap and Icon (indices 0 and 1) need an existing file before anything changes; other
        ' types are checked only by their constructors.
        If comboBoxAdd.SelectedIndex = 0 OrElse _
            comboBoxAdd.SelectedIndex = 1 Then
            If Not File.Exists(txtData.Text.Trim) Then
                ' 文件未找到
                MessageBox.Show("'" & txtData.Text.Trim & "' - 文件未找到！", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtData.Focus()
                Exit Sub
            End If
        End If

        name = txtName.Text.Trim()
        data = txtData.Text.Trim()
        comment = txtComment.Text.Trim()

        ' 编辑现有条目时先删除旧条目
        If Not comboBoxAdd.Enabled Then
            ' The selected grid row supplies the descriptor; deleting first frees the name so the
            ' re-add below doesn't clash with the old entry.
            Dim descriptor As ResourcePropertyDescriptor = DirectCast(PropertyGrid1.SelectedGridItem.PropertyDescriptor, ResourcePropertyDescriptor)
            _document.Delete(descriptor.ResourceName)
            descriptor.ResourceName = name
            descriptor.ResourceValue = data
        End If

        resourceType = DirectCast(comboBoxAdd.SelectedItem, Type)

        Try
            If resourceType Is GetType(Bitmap) Then
                Me.AddResource(name, resourceType, comment, New Bitmap(data))
            ElseIf resourceType Is GetType(Icon) Then
                ' The icon is turned into a bitmap and back into an icon handle, so the stored
                ' Icon is built from one bitmap rendering of the file's icon.
                Me.AddResource(name, resourceType, comment, Icon.FromHandle(New Bitmap(New Icon(data).ToBitmap()).GetHicon))
            ElseIf resourceType Is GetType(Cursor) Then
                Me.AddResource(name, resourceType, comment, New Cursor(data))
            ElseIf resourceType Is GetType(String) Then
                Me.AddResource(name, resourceType, comment, data)
            ElseIf resourceType Is GetType(ImageListStreamer) Then
                ' 图像流的资源名称以 .ImageStream 结尾
                If Not name.ToLower.EndsWith(".imagestream") Then
                    ' Names get .ImageStream appended unless they already end with it in any case:
                    ' toolbarImages becomes toolbarImages.ImageStream, and the text box is updated
                    ' to match.
                    name &= ".ImageStream"
                    txtName.Text = name
                End If
                ' The stream resource is added without a value; the list item below carries
                ' _currentValue as its Tag and is shown first in red.
                Me.AddResource(name, resourceType, comment, Nothing)
                ' 添加到 ListView 控件
                Dim item As New ListViewItem(name)
                item.Tag = DirectCast(_currentValue, ImageListStreamer)
                item.ForeColor = Color.Red
                item.ImageIndex = 0
                lvImageList.Items.Insert(0, item)
            Else
                If AppSettings.Version <> "v2" Then ' 添加 System.IO.PinnedBufferMemoryStream
                    If comboBoxAdd.Text = "System.IO.PinnedBufferMemoryStream" Then
                        If File.Exists(data) Then
                            ' The whole file is read into one byte array sized to the file length,
                            ' and the stream type's constructor taking a Byte() is found by
                            ' reflection over public and non-public members and invoked with it.
                            Dim fsFileStream As New System.IO.FileStream(data, FileMode.Open, FileAccess.Read, FileShare.Read)
                            Dim PinnedBufferMemoryStreamBuffer(CInt(fsFileStream.Length) - 1) As Byte
                            fsFileStream.Read(PinnedBufferMemoryStreamBuffer, 0, CInt(fsFileStream.Length))
                            fsFileStream.Flush()
                            fsFileStream.Close()
                            Dim PinnedBufferMemoryStreamType As Type = Type.GetType("System.IO.PinnedBufferMemoryStream")
                            _currentValue = PinnedBufferMemoryStreamType.GetConstructor( _
                                BindingFlags.Instance Or BindingFlags.Public Or _
                                BindingFlags.NonPublic, Nothing, New Type() {GetType(Byte())}, Nothing).Invoke( _
                                New Object() {PinnedBufferMemoryStreamBuffer})
                        End If
                    End If
                End If
                ' Types not handled above are added with _currentValue as is: the last grid
                ' selection or property edit, or the stream just built.
                Me.AddResource(name, resourceType, comment, _currentValue)
            End If
        Catch

        End Try

        ' The pane follows the current resource: image types hide the add pane and clear the
        ' fields, image streams show the list, and everything else hides it. Disabling comboBoxAdd
        ' makes the next press an update.
        Select Case _document.Current.Category
            Case "Bitmap", "Icon", "Cursor"
                txtName.Text = ""
                txtData.Text = ""
                txtComment.Text = ""
                GroupBox1.Visible = False
                lvImageList.Visible = False
            Case "ImageListStreamer"
                lvImageList.Visible = True
            Case Else
                lvImageList.Visible = False
        End Select

        comboBoxAdd.Enabled = False

    End Sub

#End Region

#Region " 已选择的资源类型 "

    ''' <summary>
    ''' Shows the inputs that fit the chosen type index: the file button for 0, 1, 4 and 5,
    ''' translation controls for 2 (String) only when licensed and lblComment is hidden, which
    ''' LoadFile arranges for non-.resX files, and no data field for 3, since image streams are
    ''' edited through the list view. Types appended later fall to Case Else.
    ''' </summary>
    Private Sub comboBoxAdd_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles comboBoxAdd.SelectedIndexChanged

        txtData.Visible = True
        lblData.Visible = True
        Button1.Visible = False
        Label1.Visible = False
        ComboBox1.Visible = False
        ComboBox2.Visible = False

        Select Case comboBoxAdd.SelectedIndex
            ' 图片
            Case 0, 1, 4, 5
                imgButton.Visible = True
                ' 字符串
            Case 2
                If LicenseManager.IsLicensed Then
                    Button1.Visible = Not lblComment.Visible
                    Label1.Visible = Not lblComment.Visible
                    ComboBox1.Visible = Not lblComment.Visible
                    ComboBox2.Visible = Not lblComment.Visible
                Else
                    Button1.Visible = False
                    Label1.Visible = False
                    ComboBox1.Visible = False
                    ComboBox2.Visible = False
                End If
                imgButton.Visible = False
                ' ImageListStreamer
            Case 3
                imgButton.Visible = False
                txtData.Visible = False
                lblData.Visible = False
                ' 其他
            Case Else
                imgButton.Visible = False
        End Select

    End Sub

#End Region

#Region " 校验输入 "

    ' 资源必须有名称
    Private Sub txtName_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles txtName.Validating

        ' A blank name shows the error icon and any other name clears it; e is never cancelled, so
        ' focus can still leave the box.
        If txtName.Text.Trim.Length = 0 Then
            ValidationErrors.SetError(txtName, "请输入的资源名称。")
        Else
            ValidationErrors.SetError(txtName, "")
        End If

    End Sub

#End Region

#Region " 属性网格处理程序 "

    ''' <summary>
    ''' Makes the chosen row the document's current resource and fills the pane for its category:
    ''' previews for images, the list view for image streams and text fields for other types.
    ''' Category rows have no PropertyDescriptor and other descriptor classes fail the cast, so both
    ''' leave without changes. It ends by disabling comboBoxAdd, which puts btnSave in update mode,
    ''' and storing the row's value in _currentValue.
    ''' </summary>
    Private Sub PropertyGrid1_SelectedGridItemChanged(ByVal sender As Object, ByVal e As SelectedGridItemChangedEventArgs) Handles PropertyGrid1.SelectedGridItemChanged

        Dim descriptor As ResourcePropertyDescriptor = Nothing

        Try
            ' 忽略非资源的网格项
            descriptor = DirectCast(e.NewSelection.PropertyDescriptor, ResourcePropertyDescriptor)
        Catch
            Exit Sub
        End Try
        If descriptor Is Nothing Then
            Exit Sub
        End If

        ' 更改当前项目
        _document.Current = descriptor
        ' 禁用导出
        ToolbarControl1.Items(9).Enabled = False

        ' The comment box becomes editable only in the text branch below.
        txtComment.Enabled = False

        Select Case descriptor.Category

            Case "Bitmap"

                comboBoxAdd.SelectedIndex = 0
                PreviewBox.Image = DirectCast(descriptor.ResourceValue, Bitmap)
                PreviewBox.BringToFront()
                GroupBox1.Visible = False
                lvImageList.Visible = False
                ToolbarControl1.Items(9).Enabled = True ' 启用导出

            Case "Icon"

                comboBoxAdd.SelectedIndex = 1
                ' Icons are previewed, and later exported, through a bitmap conversion.
                PreviewBox.Image = DirectCast(descriptor.ResourceValue, Icon).ToBitmap
                PreviewBox.BringToFront()
                GroupBox1.Visible = False
                lvImageList.Visible = False
                ToolbarControl1.Items(9).Enabled = True ' 启用导出

            Case "Cursor"

                comboBoxAdd.SelectedIndex = 4
                Dim resourceCursor As Cursor = DirectCast(descriptor.ResourceValue, Cursor)

                ' The cursor is drawn over a dark cyan fill of its own size, so its transparent
                ' parts show as dark cyan in the preview.
                Dim bmp As New Bitmap(resourceCursor.Size.Width, resourceCursor.Size.Height)
                ' 将光标绘制到位图
                Dim bmpGraphics As Graphics = Graphics.FromImage(bmp)
                bmpGraphics.FillRectangle(New SolidBrush(Color.DarkCyan), 0, 0, bmp.Width, bmp.Height)
                resourceCursor.Draw(bmpGraphics, New Rectangle(0, 0, bmp.Width, bmp.Height))
                PreviewBox.Image = bmp
                bmpGraphics.Dispose()

                PreviewBox.BringToFront()
                GroupBox1.Visible = False
                lvImageList.Visible = False
                ToolbarControl1.Items(9).Enabled = False ' 禁用导出

            Case "ImageListStreamer"

                comboBoxAdd.SelectedIndex = 3
                lvImageList.BringToFront()
                lvImageList.Visible = True
                GroupBox1.Visible = False
                ToolbarControl1.Items(9).Enabled = True ' 启用导出

            Case Else

                If descriptor.ResourceValue IsNot Nothing Then
                    ' 属性类型不在列表中时添加它
                    Dim idx As Integer = comboBoxAdd.Items.IndexOf(descriptor.PropertyType)
                    If idx = -1 Then
                        idx = comboBoxAdd.Items.Add(descriptor.PropertyType)
                    End If

                    comboBoxAdd.SelectedIndex = idx
                    txtName.Text = descriptor.ResourceName
                    txtData.Text = descriptor.ResourceValue.ToString
                    txtComment.Text = descriptor.ResourceComment
                    txtComment.Enabled = True
                    GroupBox1.BringToFront()
                    GroupBox1.Visible = True
                    lvImageList.Visible = False
                End If

        End Select

        comboBoxAdd.Enabled = False
        _currentValue = e.NewSelection.Value

    End Sub

#End Region

#Region " 拖放 "

    ''' <summary>
    ''' Only file drops are accepted, as a copy.
    ''' </summary>
    Private Sub PropertyGrid1_DragEnter(ByVal sender As [Object], ByVal e As DragEventArgs) Handles PropertyGrid1.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    ''' <summary>
    ''' Only the first dropped file is opened; LoadFile picks the format from its extension.
    ''' </summary>
    Private Sub PropertyGrid1_DragDrop(ByVal sender As [Object], ByVal e As DragEventArgs) Handles PropertyGrid1.DragDrop
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim DropFiles As Array = DirectCast(e.Data.GetData(DataFormats.FileDrop), Array)
            LoadFile(DropFiles.GetValue(0).ToString)
        End If
    End Sub

#End Region

#Region " 属性值更改处理程序 "

    ''' <summary>
    ''' Keeps txtData and _currentValue in step with edits made directly in the grid, so a following
    ''' Save uses the edited value.
    ''' </summary>
    Private Sub PropertyGrid1_PropertyValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs) Handles PropertyGrid1.PropertyValueChanged
        txtData.Text = e.ChangedItem.Value.ToString
        _currentValue = e.ChangedItem.Value
    End Sub

#End Region

#Region " HTTP 请求字符串 "

    ''' <summary>
    ''' Fetches url as UTF-8 text, asking for gzip or deflate and unwrapping the stream to match the
    ''' response's Content-Encoding. Failures are returned rather than thrown, as "[Error] "
    ''' followed by the message, which Button1_Click checks for. Web errors other than protocol
    ''' errors, receive failures and name resolution failures, such as a timeout, get one retry;
    ''' timeout is in milliseconds.
    ''' </summary>
    Public Function DownloadString(ByVal url As String, _
    Optional ByVal timeout As Integer = 5000) As String

        Dim mySR As StreamReader = Nothing ' 读取网页内容
        Dim myStream As Stream = Nothing ' 要读取的流
        Dim myResponse As System.Net.HttpWebResponse = Nothing
        Dim myRequest As System.Net.HttpWebRequest = Nothing
        Dim blnRetry As Boolean = False

        Dim str_Result As String = ""

        Try
            While True
                Try
                    myRequest = DirectCast(System.Net.WebRequest.Create(New Uri(url)), System.Net.HttpWebRequest)
                    myRequest.Headers.Add(System.Net.HttpRequestHeader.AcceptEncoding, "gzip,deflate")
                    myRequest.Timeout = timeout
                    myRequest.Proxy = System.Net.WebRequest.DefaultWebProxy
                    myRequest.Proxy.Credentials = System.Net.CredentialCache.DefaultCredentials
                    myRequest.UserAgent = "Mozilla/4.0 (compatible; MSIE 8.0; Windows NT 5.1)"
                    myRequest.KeepAlive = False

                    myResponse = DirectCast(myRequest.GetResponse(), System.Net.HttpWebResponse)

                    ' 获取响应内容
                    myStream = myResponse.GetResponseStream()
                    If myResponse.ContentEncoding.ToLower().Contains("gzip") Then
                        myStream = New System.IO.Compression.GZipStream(myStream, System.IO.Compression.CompressionMode.Decompress)
                    ElseIf myResponse.ContentEncoding.ToLower().Contains("deflate") Then
                        myStream = New System.IO.Compression.DeflateStream(myStream, System.IO.Compression.CompressionMode.Decompress)
                    End If

                    ' 将响应读入字符串
                    mySR = New StreamReader(myStream, System.Text.Encoding.UTF8)
                    str_Result = mySR.ReadToEnd()
                    Exit While

                Catch ex As WebException

                    If (ex.Status <> WebExceptionStatus.ProtocolError) AndAlso _
                      (ex.Status <> WebExceptionStatus.ReceiveFailure) AndAlso _
                      (ex.Status <> WebExceptionStatus.NameResolutionFailure) Then

                        If Not blnRetry Then
                            ' 重试一次
                            blnRetry = True
                            Continue While
                        End If

                        str_Result = "[Error] " & ex.Message
                        Exit While

                    Else
                        ' 协议错误（例如 404、500 等）不再重试
                        str_Result = "[Error] " & ex.Message
                        Exit While
                    End If
                Catch ex As Exception
                    str_Result = "[Error] " & ex.Message
                    Exit While
                End Try
            End While
        Finally
            ' Reader, stream and response are closed and the request aborted on every path,
            ' including after an error.
            If (mySR IsNot Nothing) Then
                ' 释放资源
                mySR.Close()
                mySR.Dispose()
                mySR = Nothing
            End If
            If (myStream IsNot Nothing) Then
                myStream.Close()
                myStream.Dispose()
                myStream = Nothing
            End If
            If (myResponse IsNot Nothing) Then
                myResponse.Close()
                myResponse = Nothing
            End If
            If (myRequest IsNot Nothing) Then
                myRequest.Abort()
                myRequest = Nothing
            End If
        End Try
        Return str_Result

    End Function

#End Region

#Region " 翻译按钮单击方法 "

    ' 翻译数据字段
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' Translates txtData between the languages in ComboBox1 and ComboBox2. "&" characters are
        ' removed first, so &Open is sent as Open. The Google endpoint is tried first and the
        ' Microsoft Translator endpoint only when it returns an error; a parse failure repeats the
        ' whole attempt once. Requests run on the UI thread with a 5-second timeout each, with the
        ' button disabled meanwhile.
        Me.Cursor = Cursors.WaitCursor
        Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Button1.Enabled = False

        Dim blnRetry As Boolean = False
        Dim str_Text As String
        Dim str_Result As String

        Do
            str_Text = txtData.Text.Replace("&", "")
            If str_Text = "" Then
                Exit Do
            End If

            ' 使用 Google 翻译
            str_Result = DownloadString("http://www.google.com/translate_a/t?client=ig&q=" & HttpUtility.UrlEncode(str_Text) & _
                "&langpair=" & CType(ComboBox1.SelectedItem, LanguageItem).ShortId & "|" & CType(ComboBox2.SelectedItem, LanguageItem).ShortId, 5000)

            ' Replies of two characters or fewer are not parsed.
            If str_Result.Length > 2 Then

                Try
                    If str_Result.StartsWith("[Error] ") Then
                        ' Google 翻译失败，改用 Microsoft 翻译
                        str_Result = DownloadString("http://api.microsofttranslator.com/v2/Http.svc/Translate?&appId=YOUR_APP_ID&text=" & HttpUtility.UrlEncode(str_Text) & _
                            "&from=" & CType(ComboBox1.SelectedItem, LanguageItem).ShortId & "&to=" & CType(ComboBox2.SelectedItem, LanguageItem).ShortId, 5000)

                        If str_Result.StartsWith("[Error] ") Then
                            Throw New System.Exception(str_Result)
                        End If

                        ' The translation is the text of the first <string> element, with encoded
                        ' <br> tags turned into line breaks.
                        Dim myMC As MatchCollection = New Regex("<string [^>]*>([\w|\t|\r|\W]*?)</string>").Matches(str_Result)

                        If myMC.Count > 0 Then
                            str_Text = myMC.Item(0).Groups(1).Value.Trim.Replace("&lt;br&gt;", vbCrLf)
                        End If

                    ElseIf str_Result.StartsWith("[""") AndAlso str_Result.EndsWith("]]]") Then
                        ' A reply shaped like ["Hallo",[[...]]] yields the text between the first
                        ' quote and the quote before ,[[: IndexOf(",[[") is 8, so Substring(2, 5)
                        ' gives Hallo.
                        str_Text = str_Result.Substring(2, (str_Result.IndexOf(",[[") - 3))
                    ElseIf Not str_Result.StartsWith("""") Then
                        If str_Result.StartsWith("[""") Then
                            ' For ["Hallo","Hello"] the first "," sits at index 7, so Substring(2,
                            ' 5) again gives Hallo.
                            str_Text = str_Result.Substring(2, (str_Result.IndexOf(""",""") - 2))
                        End If
                    Else
                        ' A bare quoted reply loses its first and last characters: "Hallo" becomes
                        ' Hallo.
                        str_Text = str_Result.Substring(1, (str_Result.Length - 2))
                    End If

                    ' 清理转义字符并解码
                    str_Text = HttpUtility.UrlDecode(str_Text.Replace("\n", "").Replace("\r\n", "").Replace("\x", "%")).Replace("\""", """")
                Catch
                    ' On any parse or fallback error the loop runs once more from the start,
                    ' re-reading txtData; a second failure falls through with str_Text as it
                    ' stood.
                    If Not blnRetry Then
                        ' 再试一次
                        blnRetry = True
                        Continue Do
                    End If
                End Try

            End If

            ' txtData is overwritten only with a non-empty result.
            If str_Text <> "" Then
                txtData.Text = str_Text
            End If

            Exit Do
        Loop

        Button1.Enabled = True

        Me.Cursor = Cursors.Default
        Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

#End Region

#Region " 语言组合框帮助类 "

    ' 语言组合框项
    Friend Class LanguageItem

        ''' <summary>
        ''' ShortId is the language code used in requests and settings; LongId is the display name
        ''' returned by ToString, which the combo boxes sort and search on.
        ''' </summary>
        Public ShortId As String
        Public LongId As String

        ''' <summary>
        ''' Takes the code first and the display name second, the order frmMain_Load passes them
        ''' from _languageCodes and _languageNames.
        ''' </summary>
        Public Sub New(ByVal _ShortID As String, ByVal _LongID As String)
            ShortId = _ShortID
            LongId = _LongID
        End Sub

        Public Overrides Function ToString() As String
            Return LongId
        End Function

    End Class

#End Region

    ''' <summary>
    ''' Members use default numbering, from Value0 = 0 to Value17 = 17.
    ''' </summary>
    Public Enum FormatCode
        Value0
        Value1
        Value2
        Value3
        Value4
        Value5
        Value6
        Value7
        Value8
        Value9
        Value10
        Value11
        Value12
        Value13
        Value14
        Value15
        Value16
        Value17
    End Enum

    ''' <summary>
    ''' Default numbering again, from Value0 = 0 to Value5 = 5.
    ''' </summary>
    Public Enum AlignMode
        Value0
        Value1
        Value2
        Value3
        Value4
        Value5
    End Enum

End Class
