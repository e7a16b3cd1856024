' Provides a modal property editor that lets the user pick an image or icon file, loads it and
' returns it as the new property value. EditValue acts only when there is a context with an
' instance and an editor service. It casts the instance to ResourceDocument, records the chosen
' path on that document's Current descriptor and shows the loaded picture in frmMain.PreviewBox.
' GetEditStyle reports Modal under the same context condition, so the property grid offers a
' button that calls EditValue.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

''' <summary>
''' Selects an image for the Image property.
''' </summary>
Public Class BitmapImageEditor

    Inherits ImageEditor

    Private _editorService As IWindowsFormsEditorService = Nothing

    ' Editor界面编辑值，这里是编辑图片，供打开窗体，选择编辑。
    Public Overloads Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As [Object]) As [Object]
        Dim descriptor As ResourcePropertyDescriptor
        Dim loadedBitmap As Bitmap
        Dim loadedIcon As Icon
        ' Starts as the incoming value, so a cancelled dialog, or a missing context, instance,
        ' provider or service, returns the property unchanged.
        Dim objectValue As [Object] = value
        If Not (context Is Nothing) Then
            If context.Instance IsNot Nothing Then
                If Not (provider Is Nothing) Then
                    _editorService = _
                       CType(provider.GetService(GetType(IWindowsFormsEditorService)), _
                       IWindowsFormsEditorService)
                    If _editorService IsNot Nothing Then
                        ' The instance is cast to ResourceDocument, and any other instance type
                        ' makes CType throw.
                        Dim document As ResourceDocument = CType(context.Instance, ResourceDocument)
                        descriptor = document.Current
                        Dim dialog As New OpenFileDialog()
                        ' The runtime type of the current value chooses the mode: an Icon value
                        ' limits the dialog to .ico files, and anything else gets the general
                        ' image filter.
                        If value.[GetType]().FullName <> "System.Drawing.Icon" Then
                            dialog.DefaultExt = "bmp"
                            dialog.Filter = "所有图像文件(*.bmp,*.gif,*.ico,*.jpg,*.png,*.tif,*.emf,*.wmf)|" + "*.bmp;*.gif;*.ico;*.jpg;*.jpeg;*.png;*.tif;*.tiff;*.emf;*.wmf|" + "Windows 位图 (*.bmp,*.dib)|" + "*.bmp;*.dib;|" + "CompuServe GIF (*.gif)|" + "*.gif;|" + "JPEG 图像 (*.jpg,*.jpeg)|" + "*.jpg;*.jpeg;|" + "Portable Network Graphics (*.png)|" + "*.png;|" + "标记图像文件 (*.tif, *.tiff)|" + "*.tif;*.tiff;"
                        Else
                            dialog.DefaultExt = "ico"
                            dialog.Filter = "Icon files(*.ico)|*.ico"
                        End If
                        dialog.RestoreDirectory = True
                        dialog.Title = "打开一个图像文件"
                        If dialog.ShowDialog() = DialogResult.OK Then
                            descriptor.FileName = dialog.FileName
                            ' The same type test is repeated so the loaded object matches the
                            ' property type: an Icon stays an Icon and is converted to a Bitmap
                            ' only for the preview.
                            If value.[GetType]().FullName = "System.Drawing.Icon" Then
                                loadedIcon = New Icon(descriptor.FileName)
                                objectValue = loadedIcon
                                ' 显示在预览框
                                frmMain.PreviewBox.Image = _
                                   CType(objectValue, Icon).ToBitmap()
                            Else
                                loadedBitmap = New Bitmap(descriptor.FileName)
                                objectValue = loadedBitmap
                                ' 显示在预览框
                                frmMain.PreviewBox.Image = CType(objectValue, Bitmap)
                            End If
                        End If
                        ' Disposed whether or not the user confirmed, after the chosen file name
                        ' has been read.
                        dialog.Dispose()
                    End If
                End If
            End If
        End If
        Return objectValue
    End Function 'EditValue

    ''' <summary>
    ''' Gets the editor style used by the EditValue method.
    ''' </summary>
    Public Overloads Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        ' Without an instance the base editor's style is used, so the dialog is only offered where
        ' EditValue can act.
        If Not (context Is Nothing) AndAlso context.Instance IsNot Nothing Then
            Return UITypeEditorEditStyle.Modal
        End If
        Return MyBase.GetEditStyle(context)
    End Function 'GetEditStyle

End Class 'BitmapImageEditor
