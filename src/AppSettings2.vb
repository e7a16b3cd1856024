' Holds process-wide settings and helpers as module members: the settings XML document and its
' config path, menu font values, and platform flags computed once at startup from the OS version.
' DecryptString turns Base64 text back into a string with AES. It then passes the raw bytes
' through DetectEncoding to pick a decoding and through RemoveNullChars to strip the zero tail
' left in its buffer. ListViewItemSorter orders ListView rows by one column, read as text, as a
' size with a unit suffix, or as a date. MemoryOptimizer forces a garbage collection and then
' trims the process working set on Windows NT platforms.
Imports System.Collections
Imports System.Drawing
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Windows.Forms.PropertyGridInternal

Module AppSettings2

    Public _settingsXml As New XmlDocument()
    Public _settingsXmlNodes As XmlNodeList
    ''' <summary>
    ''' The path is the executable's own path with .xml appended, so tool.exe gives tool.exe.xml
    ''' beside it.
    ''' </summary>
    Public _configFilePath As String = System.Windows.Forms.Application.ExecutablePath + ".xml"
    Public _resourceName As String = "fishResource"
    Public _resourceTitle As String = "Resource .NET"
    Public _keepOnTop As Boolean = False
    Public _wildcard As String = "*"
    ''' <summary>
    ''' Both menu font values are read once when the module initializes, so later changes to the
    ''' system menu font are not picked up.
    ''' </summary>
    Public _menuFont As Font = SystemInformation.MenuFont
    Public _menuFontName As String = SystemInformation.MenuFont.Name
    ' These mean versions of Windows; Mono gives the kernel's version, so they are false off Windows.
    Public _isWindowsVistaOrLater As Boolean = Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso Environment.OSVersion.Version.Major >= 6
    ''' <summary>
    ''' True only on Win32NT platforms; GotoLabel reads it to decide whether to add a drop shadow
    ''' class style.
    ''' </summary>
    Public _dropShadowEnabled As Boolean = Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso Environment.OSVersion.Version.ToString() >= New Version(5, 1, 0).ToString()
    ''' <summary>
    ''' AndAlso keeps NativeHelpers.DwmIsCompositionEnabled from being called unless the
    ''' Vista-or-later flag is already true, so the native DWM call is never attempted on older
    ''' Windows or off Windows.
    ''' </summary>
    Public _isCompositionEnabled As Boolean = _isWindowsVistaOrLater AndAlso NativeHelpers.DwmIsCompositionEnabled()


    ''' <summary>
    ''' DebuggerHidden keeps the debugger from stepping into this method or stopping at breakpoints
    ''' inside it.
    ''' </summary>
    <DebuggerHidden()> _
    Public Function DecryptString(ByVal EncrStr As String, ByVal Key As String, Optional ByVal i As Integer = 0) As String
        ' Any failure, such as bad Base64, a wrong key or bad padding, lands in the Catch, which
        ' returns the input unchanged, so a plain string passed in comes back as it was.
        Try
            ' In VB, Nothing compares equal to "", so a Nothing input also returns an empty string
            ' without touching the cipher.
            If EncrStr = "" Then
                Return ""
            End If
            Dim RMCrypto As New RijndaelManaged
            Dim byteIn() As Byte
            Dim byteKey() As Byte
            ' The same fixed 16-byte IV is used on every call, so the text must have been
            ' encrypted with this IV and the padded key below.
            Dim byteIV() As Byte = {&H79, &HF1, &HA, &H1, &H84, &H4A, &HB, &H27, &HFF, &H5B, &H2D, &H4E, &HE, &HD3, &H16, &H3E}

            Dim Lng As Integer
            Dim tmpStr As String
            Dim tmpIV() As Byte
            Dim StrLen As Integer

            ' The key is forced to exactly 32 characters, giving a 32-byte (256-bit) AES key:
            ' "abc" becomes "abc" followed by 29 "X" characters, and a 40-character key keeps only
            ' its first 32.
            StrLen = Len(Key)
            If StrLen >= 32 Then
                tmpStr = Left(Key, 32)

            Else
                StrLen = Len(Key)
                Dim Ext As Integer = 32 - StrLen
                tmpStr = Key & StrDup(Ext, "X")

            End If
            ' Encoding.ASCII turns any non-ASCII character into "?", so keys that differ only in
            ' such characters give the same key bytes.
            byteKey = System.Text.Encoding.ASCII.GetBytes(tmpStr.ToCharArray)
            tmpIV = byteIV

            ' Convert.FromBase64String throws FormatException on text that is not Base64, which
            ' sends control to the Catch.
            byteIn = Convert.FromBase64String(EncrStr)

            ' In VB, byteIn.Length is the upper index, so the buffer is one byte longer than the
            ' ciphertext. Removing the padding leaves the plaintext shorter still, so the buffer's
            ' tail stays zero.
            Dim byteTemp(byteIn.Length) As Byte
            Dim strmIn As New MemoryStream(byteIn)
            Dim DeCryptostream As New CryptoStream(strmIn, RMCrypto.CreateDecryptor(byteKey, tmpIV), CryptoStreamMode.Read)

            ' One Read call decrypts into byteTemp. The whole buffer, zero tail included, is
            ' decoded next.
            Lng = DeCryptostream.Read(byteTemp, 0, byteTemp.Length)

            strmIn.Close()
            DeCryptostream.Close()
            ' The zero bytes decode to Chr(0) characters, which RemoveNullChars then drops.
            Return RemoveNullChars(DetectEncoding(byteTemp).GetString(byteTemp))
        Catch
            Return EncrStr
        End Try
    End Function

    ''' <summary>
    ''' Removes Chr(0) characters by searching the untouched input from the last hit and cutting
    ''' that position out of the working copy. Because pos is not advanced, a trailing run of nulls
    ''' is found at the same index on each pass. For "ab" plus two nulls, the search hits 3 and the
    ''' copy becomes "ab" plus one null. It hits 3 again and the copy becomes "ab"; 3 now exceeds
    ''' length 2, so the loop exits.
    ''' </summary>
    Public Function RemoveNullChars(ByVal str As String) As String
        Dim pos As Integer = 1
        Dim str_replace As String = str
        While pos > 0
            ' InStr is 1-based and returns 0 when no further null is found, which ends the loop;
            ' an input with no nulls, or an empty one, comes back unchanged.
            pos = InStr(pos, str, Chr(0), CompareMethod.Binary)
            If pos > 0 Then
                str_replace = Left(str_replace, pos - 1) & Right(str_replace, Len(str_replace) - pos)
            End If
            If (pos > str_replace.Length) Then
                Exit While
            End If
        End While

        Return str_replace
    End Function

    ''' <summary>
    ''' Picks UTF-8 as soon as any byte is above 127, otherwise ASCII. Bytes 72 105 stay ASCII,
    ''' while 195 169 selects UTF-8, and an empty array yields ASCII.
    ''' </summary>
    Public Function DetectEncoding(ByVal bytes As Byte()) As System.Text.Encoding
        Dim encode As Encoding = Encoding.ASCII
        For i As Integer = 0 To bytes.Length - 1
            If bytes(i) > 127 Then
                encode = Encoding.UTF8
                Exit For
            End If
        Next
        Return encode
    End Function

    ''' <summary>
    ''' IComparer for a ListView: Compare reads the SortColumn sub-item of both rows and compares
    ''' them as text, size or date. When ColumnDataTypes is long enough, it chooses the type for
    ''' each column.
    ''' </summary>
    Public Class ListViewItemSorter
        Implements IComparer

        Private _sortColumn As Integer
        Private _sortDirection As SortOrder
        Private _dataType As ColumnDataType
        Private _columnDataTypes As ColumnDataType()

        Public Property SortColumn() As Integer
            Get
                Return _sortColumn
            End Get
            Set(ByVal value As Integer)
                ' Assigning the column already in use flips the direction, with None becoming
                ' Ascending, so setting it from the same header twice reverses the order; a
                ' different column keeps the current direction.
                If _sortColumn = value Then
                    If _sortDirection = SortOrder.Ascending Then
                        _sortDirection = SortOrder.Descending
                    ElseIf _sortDirection = SortOrder.Descending Then
                        _sortDirection = SortOrder.Ascending
                    Else
                        _sortDirection = SortOrder.Ascending
                    End If
                End If
                _sortColumn = value
            End Set
        End Property

        Public Property SortDirection() As SortOrder
            Get
                Return _sortDirection
            End Get
            Set(ByVal value As SortOrder)
                _sortDirection = value
            End Set
        End Property

        Public Property DataType() As ColumnDataType
            Get
                Return _dataType
            End Get
            Set(ByVal value As ColumnDataType)
                _dataType = value
            End Set
        End Property

        Public Property ColumnDataTypes() As ColumnDataType()
            Get
                Return _columnDataTypes
            End Get
            Set(ByVal value As ColumnDataType())
                _columnDataTypes = value
            End Set
        End Property

        Public Sub New(ByVal col As Integer, ByVal ord As SortOrder, ByVal cmod As ColumnDataType)
            _sortColumn = col
            _sortDirection = ord
            _dataType = cmod
        End Sub

        Public Sub New()
            _sortColumn = 0
            _sortDirection = SortOrder.Ascending
            _dataType = ColumnDataType.Text
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' With no direction every pair compares equal, leaving the order to the sort
            ' algorithm.
            If _sortDirection = SortOrder.None Then Return 0
            Dim result As Integer = 0
            Dim itemX As ListViewItem = CType(x, ListViewItem)
            Dim dateX As DateTime
            Dim itemY As ListViewItem = CType(y, ListViewItem)
            ' Rows with different sub-item counts are ordered by count first. That result is not
            ' reversed for Descending, because the negation below runs only when the counts match.
            If itemX.SubItems.Count <> itemY.SubItems.Count Then
                result = itemX.SubItems.Count.CompareTo(itemY.SubItems.Count)
            End If
            If result = 0 Then
                ' A type given for the column wins over DataType and is written back into
                ' _dataType, so afterwards DataType reports the last sorted column's type. Columns
                ' beyond the array use whatever _dataType already holds.
                If _columnDataTypes IsNot Nothing AndAlso _columnDataTypes.Length > _sortColumn Then
                    _dataType = _columnDataTypes(_sortColumn)
                End If
                Dim dateY As DateTime
                Select Case _dataType
                    Case ColumnDataType.Text
                        ' String.Compare with two arguments is culture-sensitive and
                        ' case-sensitive.
                        result = String.Compare(itemX.SubItems(_sortColumn).Text, itemY.SubItems(_sortColumn).Text)
                    Case ColumnDataType.Size
                        Dim sizeX As Single = 0
                        Dim sizeY As Single = 0
                        ' Size text is a number with a " KB", " MB", " GB" or " TB" suffix, scaled
                        ' by powers of 1024, or a number with " bytes" removed: "2 KB" gives 2048
                        ' and "1.5 MB" gives 1572864. Empty text counts as 0. CSng parses with the
                        ' current culture and throws on any other text.
                        If itemX.SubItems(_sortColumn).Text <> "" Then
                            If itemX.SubItems(_sortColumn).Text.EndsWith(" KB") Then
                                sizeX = CSng(itemX.SubItems(_sortColumn).Text.Replace(" KB", "")) * 1024.0F
                            ElseIf itemX.SubItems(_sortColumn).Text.EndsWith(" MB") Then
                                sizeX = CSng(itemX.SubItems(_sortColumn).Text.Replace(" MB", "")) * 1024.0F * 1024.0F
                            ElseIf itemX.SubItems(_sortColumn).Text.EndsWith(" GB") Then
                                sizeX = CSng(itemX.SubItems(_sortColumn).Text.Replace(" GB", "")) * 1024.0F * 1024.0F * 1024.0F
                            ElseIf itemX.SubItems(_sortColumn).Text.EndsWith(" TB") Then
                                sizeX = CSng(itemX.SubItems(_sortColumn).Text.Replace(" TB", "")) * 1024.0F * 1024.0F * 1024.0F * 1024.0F
                            Else
                                sizeX = CSng(itemX.SubItems(_sortColumn).Text.Replace(" bytes", ""))
                            End If
                        End If
                        If itemY.SubItems(_sortColumn).Text <> "" Then
                            If itemY.SubItems(_sortColumn).Text.EndsWith(" KB") Then
                                sizeY = CSng(itemY.SubItems(_sortColumn).Text.Replace(" KB", "")) * 1024.0F
                            ElseIf itemY.SubItems(_sortColumn).Text.EndsWith(" MB") Then
                                sizeY = CSng(itemY.SubItems(_sortColumn).Text.Replace(" MB", "")) * 1024.0F * 1024.0F
                            ElseIf itemY.SubItems(_sortColumn).Text.EndsWith(" GB") Then
                                sizeY = CSng(itemY.SubItems(_sortColumn).Text.Replace(" GB", "")) * 1024.0F * 1024.0F * 1024.0F
                            ElseIf itemY.SubItems(_sortColumn).Text.EndsWith(" TB") Then
                                sizeY = CSng(itemY.SubItems(_sortColumn).Text.Replace(" TB", "")) * 1024.0F * 1024.0F * 1024.0F * 1024.0F
                            Else
                                sizeY = CSng(itemY.SubItems(_sortColumn).Text.Replace(" bytes", ""))
                            End If
                        End If
                        result = sizeX.CompareTo(sizeY)
                    Case ColumnDataType.[Date]
                        Try
                            ' Text that does not parse as a date becomes DateTime.MinValue, so
                            ' such rows sort first in ascending order instead of failing the
                            ' comparison.
                            dateX = DateTime.Parse(itemX.SubItems(_sortColumn).Text)
                        Catch
                            dateX = New DateTime(DateTime.MinValue.Ticks)
                        End Try
                        Try
                            dateY = DateTime.Parse(itemY.SubItems(_sortColumn).Text)
                        Catch
                            dateY = New DateTime(DateTime.MinValue.Ticks)
                        End Try
                        result = DateTime.Compare(dateX, dateY)
                End Select
                ' Descending negates the typed comparison: 2048 against 1024 gives 1, which
                ' becomes -1.
                If _sortDirection = SortOrder.Descending Then
                    result = -result
                End If
            End If
            Return result
        End Function

        Public Enum ColumnDataType As Integer
            Text = 0
            Size = 1
            [Date] = 2
        End Enum
    End Class

    ''' <summary>
    ''' TrimWorkingSet first collects garbage and waits for finalizers so freed managed memory is
    ''' released. It then calls SetProcessWorkingSetSize with -1 for both sizes, which asks Windows
    ''' to remove as many pages as it can from the working set. The platform check keeps the
    ''' kernel32 call from being made anywhere but Win32NT.
    ''' </summary>
    Friend Class MemoryOptimizer
        Private Declare Function SetProcessWorkingSetSize Lib "kernel32.dll" (ByVal process As IntPtr, ByVal minimumWorkingSetSize As IntPtr, ByVal maximumWorkingSetSize As IntPtr) As Integer

        Public Shared Sub TrimWorkingSet()
            GC.Collect()
            GC.WaitForPendingFinalizers()
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                SetProcessWorkingSetSize(Process.GetCurrentProcess().Handle, New IntPtr(-1), New IntPtr(-1))
            End If
        End Sub
    End Class

End Module
