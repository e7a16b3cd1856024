Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports System.Threading

Namespace Loader
Public Class ComponentResourceLoader


    'This routine takes an instance of a form object and loads resources into
    'it from the .resources file embedded in its assembly.
    'Layout is suspended while the resource loading takes place
    Public Shared Sub load_resources(ByVal target As Object)
        ' Every path out of the Try, including the early Returns, reaches the Finally block that
        ' resumes this layout.
        If TypeOf target Is Control Then
            CType(target, Control).SuspendLayout()
        End If

        Try
            Dim objectsType As Type = target.GetType
            Dim method As MethodInfo = Nothing

            'Try to get local culture name to be able to read localized resources.
            'If the resources for the locale not found, use the neutral resources.
            Dim locale As CultureInfo = Thread.CurrentThread.CurrentCulture
            ' For type "App.Form1" under culture "de-DE", this gives "App.Form1.de-DE.resources".
            ' Only the exact culture name and the neutral file are tried.
            Dim resourcesBaseName As String = objectsType.FullName & "." & locale.Name & ".resources"

            Dim s As Stream = objectsType.Assembly.GetManifestResourceStream(resourcesBaseName)
            If s Is Nothing Then
                s = objectsType.Assembly.GetManifestResourceStream(objectsType.FullName & ".resources")
            End If

            ' With no embedded resources, nothing is applied. The Finally block still resumes
            ' layout.
            If s Is Nothing Then
                Return
            End If

            Dim rs As ResourceSet = New ResourceSet(s)

            'Copy this resource hash to a hashtable since resourceSet only allows one enumeration
            Dim resourceEnum As IDictionaryEnumerator = rs.GetEnumerator
            ' The keys are kept so later steps can test whether an entry exists before asking the
            ' resource manager for it.
            Dim resources As Hashtable = New Hashtable
            While resourceEnum.MoveNext
                resources.Add(resourceEnum.Key, resourceEnum.Value)
            End While
            ' Closing the set also closes the resource stream.
            rs.Close()
            If resources.Count = 0 Then
                Return
            End If

            'Suspend the layout of every control field that holds child controls
            Dim members As FieldInfo() = objectsType.GetFields(BindingFlags.DeclaredOnly Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim memInfo As FieldInfo
            For Each memInfo In members
                If memInfo.FieldType.IsClass Then
                    Dim compObj As Object = memInfo.GetValue(target)
                    ' Only controls that have children are suspended. The reverse loop further
                    ' down resumes exactly this same set.
                    If compObj IsNot Nothing AndAlso TypeOf compObj Is Control AndAlso CType(compObj, Control).Controls.Count > 0 Then
                        CType(compObj, Control).SuspendLayout()
                    End If
                End If
            Next

            'In case an object doesn't have a Name property, we will need to find its field name,
            'we use reflection and try to find the property that contains the object. If found
            'that object must have a backing field.
            Dim resourceManager As ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(objectsType)
            Dim mInfo As FieldInfo
            For Each mInfo In members
                ' Fields marked NonSerialized and value-type fields are skipped.
                If Not mInfo.IsNotSerialized AndAlso mInfo.FieldType.IsClass Then
                    Dim comp As Object = mInfo.GetValue(target)

                    If comp IsNot Nothing Then
                        Dim pInfo As PropertyInfo = comp.GetType.GetProperty("Name", GetType(String))
                        Dim compName As String = Nothing
                        If pInfo IsNot Nothing Then
                            compName = CStr(pInfo.GetValue(comp, Nothing))
                        End If
                        If compName Is Nothing OrElse compName = "" Then
                            'This is a strange component that doesn't have a name (ExtenderProvider for example)
                            'Reflect on objects type to find the corresponding object's name (property backed by such field) and use its
                            'name for resource names
                            Dim objProperties As PropertyInfo() = objectsType.GetProperties(BindingFlags.DeclaredOnly Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance)
                            Dim propInfo As PropertyInfo
                            For Each propInfo In objProperties
                                method = propInfo.GetGetMethod(True)
                                ' The getter must return exactly the component's runtime type and
                                ' take no parameters. Invoking it runs the property's own code on
                                ' the target.
                                If method IsNot Nothing AndAlso method.ReturnType Is comp.GetType AndAlso method.GetParameters.Length = 0 Then
                                    'We have found the getter method
                                    Dim member As Object = method.Invoke(target, Nothing)
                                    ' The match is by reference identity, not equality.
                                    If member Is comp Then
                                        'yes, it is
                                        compName = propInfo.Name
                                        Exit For
                                    End If
                                End If
                            Next
                        End If

                        If compName Is Nothing OrElse compName = "" Then
                            ' As a last resort the field's own name is used, such as the
                            ' designer's "Button1".
                            compName = mInfo.Name
                        End If

                        'Apply the resources stored under the object's name
                        If compName IsNot Nothing AndAlso compName <> "" Then

                            'We set it in two passes, first we apply the object's own resources, then the collection entries
                            ' This applies keys such as "Button1.Text" to the component's
                            ' properties.
                            resourceManager.ApplyResources(comp, compName)

                            'Handle the AutoSerializeCollection case ("Content")
                            Dim compProperty As PropertyDescriptor
                            For Each compProperty In TypeDescriptor.GetProperties(comp)
                                'Check the property for its serialization attributes
                                If compProperty.SerializationVisibility = DesignerSerializationVisibility.Content Then
                                    'This object needs to be autoserialized
                                    Dim subObj As Object = compProperty.GetValue(comp)
                                    If TypeOf subObj Is IList Then
                                        'This is a collection, generate resource for each entry of the collection
                                        Dim element As Integer = 0
                                        While element < (CType(subObj, IList).Count)
                                            Dim qualifiedCollectionEntryName As String = compName & "." & compProperty.Name
                                            'Designer saves the first member of the collection without the count, for example, a toolstrip resource will always have
                                            '<toolstrip.items>
                                            '<toolstrip1.items1>
                                            '<toolstrip2.items2.......
                                            'This makes it harder to iterate through a collection automatically without knowing about the special behavior
                                            'that designers take when serializing resource names
                                            If element > 0 Then
                                                ' For example, entry 0 reads "ToolStrip1.Items" and
                                                ' entry 2 reads "ToolStrip1.Items2". Entries without
                                                ' a key keep their current value.
                                                qualifiedCollectionEntryName &= element.ToString()
                                            End If
                                            If resources.ContainsKey(qualifiedCollectionEntryName) Then
                                                Dim collectionObj As Object = resourceManager.GetObject(qualifiedCollectionEntryName)
                                                Try
                                                    ' A list that rejects the assignment, for example
                                                    ' because it is read-only or of the wrong type,
                                                    ' leaves that entry unchanged. The error is ignored.
                                                    CType(subObj, IList)(element) = collectionObj
                                                Catch
                                                End Try
                                            End If
                                            element += 1
                                        End While
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Next


            Try
                ' The designer stores the target's own properties under "$this". Any failure here
                ' is ignored.
                resourceManager.ApplyResources(target, "$this")
            Catch
            End Try

            'Convert an AutoScaleDimensions value stored as Size to SizeF
            If resources.ContainsKey("$this.AutoScaleDimensions") Then
                Dim autoScaleObject As Object = resourceManager.GetObject("$this.AutoScaleDimensions")
                If TypeOf autoScaleObject Is Size Then
                    ' The target must be a ContainerControl here, or the cast throws. A Size value
                    ' is widened to the SizeF that AutoScaleDimensions requires.
                    CType(target, ContainerControl).AutoScaleDimensions = New SizeF(CType(autoScaleObject, Size).Width, CType(autoScaleObject, Size).Height)
                End If
            End If


            Dim componentField As FieldInfo
            ' The same fields are walked in reverse order, resuming the controls suspended
            ' earlier.
            For i As Integer = members.Length - 1 To 0 Step -1

                componentField = members(i)
                If componentField.FieldType.IsClass Then
                    Dim compObj As Object = componentField.GetValue(target)
                    If compObj IsNot Nothing AndAlso TypeOf compObj Is Control AndAlso CType(compObj, Control).Controls.Count > 0 Then
                        CType(compObj, Control).ResumeLayout(False)
                        ' ResumeLayout(False) does not run the pending layout, so PerformLayout
                        ' forces it.
                        CType(compObj, Control).PerformLayout()
                    End If
                End If
            Next i
        Finally
            If TypeOf target Is Control Then
                ' False means no layout pass runs for the target itself at this point.
                CType(target, Control).ResumeLayout(False)
            End If
        End Try
    End Sub

End Class
End Namespace
