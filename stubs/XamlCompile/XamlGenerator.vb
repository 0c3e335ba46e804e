' Stand-in for the phone SDK's XAML markup compile: for each XAML file with x:Class, the other part of that class,
' with a field for every x:Name outside templates and InitializeComponent, which loads the XAML and fills the fields.
Imports System.Text
Imports System.Xml.Linq
Imports Microsoft.CodeAnalysis

<Generator(LanguageNames.VisualBasic)>
Public Class XamlGenerator
    Implements IIncrementalGenerator

    Private Shared ReadOnly Xaml As XNamespace = "http://schemas.microsoft.com/winfx/2006/xaml"

    Public Sub Initialize(context As IncrementalGeneratorInitializationContext) Implements IIncrementalGenerator.Initialize
        Dim files = context.AdditionalTextsProvider.Where(Function(file) file.Path.EndsWith(".xaml")).
            Combine(context.CompilationProvider.Select(Function(compilation, cancel) compilation.AssemblyName))
        context.RegisterSourceOutput(files, Sub(output, file) Generate(output, file.Left, file.Right))
    End Sub

    Private Shared Sub Generate(output As SourceProductionContext, file As AdditionalText, assembly As String)
        Dim root = XElement.Parse(file.GetText().ToString())
        Dim name = IO.Path.GetFileName(file.Path)
        If root.Attribute(Xaml + "Class") Is Nothing Then Return
        Dim named = root.Descendants().Where(Function(e) e.Attribute(Xaml + "Name") IsNot Nothing AndAlso
            Not e.Ancestors().Any(Function(a) a.Name.LocalName = "DataTemplate")).ToList()
        Dim code As New StringBuilder()
        code.AppendLine("Partial Class " & root.Attribute(Xaml + "Class").Value)
        For Each element In named
            code.AppendLine($"    Friend WithEvents {element.Attribute(Xaml + "Name").Value} As {TypeName(element)}")
        Next
        code.AppendLine("    Public Sub InitializeComponent()")
        code.AppendLine($"        Global.System.Windows.Application.LoadComponent(Me, New Global.System.Uri(""/{assembly};component/{name}"", Global.System.UriKind.Relative))")
        For Each element In named
            Dim field = element.Attribute(Xaml + "Name").Value
            code.AppendLine($"        {field} = CType(FindName(""{field}""), {TypeName(element)})")
        Next
        code.AppendLine("    End Sub")
        code.AppendLine("End Class")
        output.AddSource(name & ".g.vb", code.ToString())
    End Sub

    ' Elements of the presentation namespace are controls; a clr-namespace prefix names its namespace.
    Private Shared Function TypeName(element As XElement) As String
        Dim ns = element.Name.NamespaceName
        Return "Global." & If(ns.StartsWith("clr-namespace:"), ns.Split(":"c, ";"c)(1), "System.Windows.Controls") & "." & element.Name.LocalName
    End Function
End Class
