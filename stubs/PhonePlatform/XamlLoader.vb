' Stand-in for the phone's XAML loader: builds a component's elements from the XAML embedded in its assembly,
' hooks event attributes to the component's methods and keeps {Binding} paths to read later.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows
Imports System.Xml.Linq

Friend Module XamlLoader
    Private ReadOnly Xaml As XNamespace = "http://schemas.microsoft.com/winfx/2006/xaml"
    Private Const Presentation = "http://schemas.microsoft.com/winfx/2006/xaml/presentation"

    ' The XAML file, embedded under its file name; Nothing where there is none.
    Private Function Read(assembly As Assembly, file As String) As XElement
        Using stream = assembly.GetManifestResourceStream(file)
            Return If(stream Is Nothing, Nothing, XElement.Load(stream))
        End Using
    End Function

    ' The class that the file's x:Class names, in the assembly's root namespace; Nothing where there is no such file.
    Function ClassOf(assembly As Assembly, file As String) As Type
        Dim markup = Read(assembly, file)
        If markup Is Nothing Then Return Nothing
        Dim name = markup.Attribute(Xaml + "Class").Value
        Return assembly.GetTypes().First(Function(t) t.FullName = name OrElse t.FullName.EndsWith("." & name))
    End Function

    ' resourceLocator is "/Assembly;component/File.xaml".
    Sub Load(component As Object, resourceLocator As Uri)
        Fill(component, Read(component.GetType().Assembly, resourceLocator.OriginalString.Split("/"c).Last()), component)
    End Sub

    Function Create(markup As XElement, component As Object) As Object
        If markup.Name.LocalName = "DataTemplate" Then
            Return New DataTemplate() With {.Markup = markup.Elements().First(), .Component = component}
        End If
        Dim ns = markup.Name.NamespaceName
        Dim name = If(ns = Presentation, "System.Windows.Controls", ns.Split(":"c, ";"c)(1)) & "." & markup.Name.LocalName
        Dim element = Activator.CreateInstance(If(GetType(Application).Assembly.GetType(name), component.GetType().Assembly.GetType(name)))
        Fill(element, markup, component)
        Return element
    End Function

    Private Sub Fill(target As Object, markup As XElement, component As Object)
        For Each attribute In markup.Attributes()
            Dim name = attribute.Name.LocalName, value = attribute.Value
            If attribute.Name = Xaml + "Name" Then
                CType(target, FrameworkElement).Name = value
                CType(component, FrameworkElement).Names(value) = target
            ElseIf attribute.Name.Namespace = XNamespace.None AndAlso Not name.Contains("."c) Then
                Dim handled = target.GetType().GetEvent(name)
                Dim [property] = target.GetType().GetProperty(name)
                If handled IsNot Nothing Then
                    Dim handler = component.GetType().GetMethod(value, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                    handled.AddEventHandler(target, [Delegate].CreateDelegate(handled.EventHandlerType, component, handler))
                ElseIf value.StartsWith("{Binding ") Then
                    CType(target, FrameworkElement).Bindings(name) = value.Substring(9).TrimEnd("}"c)
                ElseIf [property] IsNot Nothing AndAlso [property].CanWrite AndAlso Not value.StartsWith("{") Then
                    [property].SetValue(target, TypeDescriptor.GetConverter([property].PropertyType).ConvertFromInvariantString(value))
                End If
            End If
        Next
        For Each child In markup.Elements()
            Dim name = child.Name.LocalName
            If name.Contains("."c) Then
                ' A property element; one that the stand-in has no property for (layout, resources) is passed over.
                Dim [property] = target.GetType().GetProperty(name.Substring(name.IndexOf("."c) + 1))
                If [property] Is Nothing Then Continue For
                Dim items = TryCast([property].GetValue(target), IList)
                For Each item In child.Elements()
                    If items Is Nothing Then [property].SetValue(target, Create(item, component)) Else items.Add(Create(item, component))
                Next
            Else
                Dim element = CType(Create(child, component), FrameworkElement)
                element.Parent = CType(target, FrameworkElement)
                element.Parent.Children.Add(element)
            End If
        Next
    End Sub
End Module
