' Compiles Visual Basic script source at run time into a class library and returns an instance of
' the first type in it that implements the IData, IColumn or IExecute contract. A caller can run
' LoadScriptData for a ScriptType to fetch template pieces from the database, join them with
' BuildScript, and then pass the source to one of the public compile methods. Each of those goes
' through the private CompileScript and CompileAssembly, which pick a CodeDOM provider and add a
' fixed set of references. FindInterface then reflects over the result and creates the matching
' type.
Imports Microsoft.VisualBasic
Imports Interfaces
Imports System.IO
Imports System.Text
Imports System.Reflection
Imports Microsoft.VisualBasic.CompilerServices
Imports Microsoft.CSharp
Imports System.CodeDom.Compiler
Imports System.Windows.Forms

Public Class CScripting
#Region "   Class level variables"
    Private _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(CScripting))
    ''' <summary>
    ''' Template pieces for one ScriptType, set only by LoadScriptData from the first matching row
    ''' and exposed through the read-only properties below; they hold empty strings until that
    ''' method has found data.
    ''' </summary>
    Private _classStaticImports As String = ""
    Private _className As String = ""
    Private _classImplements As String = ""
    Private _classPublicMethod As String = ""
    Private _classEndMethod As String = ""

    ''' <summary>
    ''' Chooses the CodeDOM provider in the private CompileScript; every public compile method here
    ''' passes VB.
    ''' </summary>
    Public Enum Languages
        VB
        CSharp

    End Enum

    ''' <summary>
    ''' Numbered from 1 so that CInt of a value is the Script_ID that LoadScriptData queries:
    ''' ColumnScript is 1, ActionScript 2 and ExecuteAndForget 3.
    ''' </summary>
    Public Enum ScriptType
        ColumnScript = 1
        ActionScript
        ExecuteAndForget
    End Enum
#End Region

#Region "   Public properties"
    Public ReadOnly Property ScriptClassStaticImports() As String
        Get
            Return _classStaticImports
        End Get
    End Property

    Public ReadOnly Property ScriptClassName() As String
        Get
            Return _className
        End Get
    End Property

    Public ReadOnly Property ScriptClassImplements() As String
        Get
            Return _classImplements
        End Get
    End Property

    Public ReadOnly Property ScriptClassPublicMethod() As String
        Get
            Return _classPublicMethod
        End Get
    End Property

    Public ReadOnly Property ScriptClassEndMethod() As String
        Get
            Return _classEndMethod
        End Get
    End Property
#End Region

#Region "   Public methods"
    ''' <summary>
    ''' Compiles against the Interfaces assembly already loaded and, on zero compiler errors,
    ''' creates the type that matches scriptType. Both results come back through ByRef parameters,
    ''' and scriptResults is set whenever the method returns normally, so callers can read its
    ''' Errors when False is returned.
    ''' </summary>
    Public Function CompileScript(ByVal scriptType As ScriptType, _
                                     ByVal scriptSource As String, _
                                     ByRef scriptResults As CompilerResults, _
                                     ByRef scriptObject As Object) As Boolean

        Try
            Dim libPath As String = GetType(CInterfaces.IData).Assembly.Location
            ' The script is compiled against the Interfaces.dll this process has loaded. The casts below
            ' succeed only if the runtime resolves that reference to the same interface types the
            ' caller uses.
            scriptResults = CompileScript(scriptSource, libPath, Languages.VB)

            'Check for compile errors
            If scriptResults.Errors.Count = 0 Then
                _log.Debug("No errors received after compiling")

                'Return a new Adapter class
                Select Case scriptType
                    Case ScriptType.ActionScript
                        scriptObject = CType(FindInterface(scriptResults.CompiledAssembly, "IData"), CInterfaces.IData)
                    Case ScriptType.ColumnScript
                        scriptObject = CType(FindInterface(scriptResults.CompiledAssembly, "IColumn"), CInterfaces.IColumn)
                    Case ScriptType.ExecuteAndForget
                        scriptObject = CType(FindInterface(scriptResults.CompiledAssembly, "IExecute"), CInterfaces.IExecute)
                End Select


                'Set return values
                _log.Debug("Successfully compiled script and returned object")
                ' This is True even when no compiled type implements the interface, in which case
                ' scriptObject is Nothing.
                Return True

            Else
                _log.Warn("Errors received after compiling")
                Return False
            End If
        Catch ex As Exception
            _log.Error("CScripting.CompileScript", ex)
            Throw
        End Try


    End Function

    ''' <summary>
    ''' Follows the same pipeline as CompileScript, fixed to the IColumn contract. The reference is
    ''' the Interfaces.dll beside the running executable, not the assembly already loaded, and
    ''' nothing is logged.
    ''' </summary>
    Public Function CompileColumnScript(ByVal scriptSource As String, _
                                        ByRef scriptResults As CompilerResults, _
                                        ByRef scriptObject As Interfaces.CInterfaces.IColumn) As Boolean
        Try
            Dim libPath As String = Path.GetDirectoryName(Application.ExecutablePath)
            ' GetDirectoryName returns no trailing backslash except at a drive root, so this check
            ' keeps the separator from doubling. C:\Tools\app.exe gives C:\Tools\Interfaces.dll,
            ' and C:\app.exe gives C:\Interfaces.dll.
            If Not libPath.EndsWith("\") Then
                libPath = libPath & "\"
            End If
            libPath = libPath & "Interfaces.dll"
            scriptResults = CompileScript(scriptSource, libPath, Languages.VB)

            'Check for compile errors
            If scriptResults.Errors.Count = 0 Then

                'Return a new Adapter class
                scriptObject = CType(FindInterface(scriptResults.CompiledAssembly, "IColumn"), CInterfaces.IColumn)

                'Set return values

                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw
        End Try


    End Function

    ''' <summary>
    ''' Identical to CompileColumnScript except that the compiled type must implement IData and is
    ''' returned as that interface.
    ''' </summary>
    Public Function CompileActionScript(ByVal scriptSource As String, _
                                        ByRef scriptResults As CompilerResults, _
                                        ByRef scriptObject As Interfaces.CInterfaces.IData) As Boolean
        Try
            Dim libPath As String = Path.GetDirectoryName(Application.ExecutablePath)
            If Not libPath.EndsWith("\") Then
                libPath = libPath & "\"
            End If
            libPath = libPath & "Interfaces.dll"
            scriptResults = CompileScript(scriptSource, libPath, Languages.VB)

            'Check for compile errors
            If scriptResults.Errors.Count = 0 Then

                'Return a new Adapter class
                scriptObject = CType(FindInterface(scriptResults.CompiledAssembly, "IData"), CInterfaces.IData)

                'Set return values

                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw
        End Try


    End Function

    ''' <summary>
    ''' Joins the pieces in a fixed order, each followed by a line break, into one source text; an
    ''' empty piece only adds a blank line.
    ''' </summary>
    Public Function BuildScript(ByVal classImports As String, _
                                    ByVal beginClass As String, _
                                    ByVal beginMethod As String, _
                                    ByVal mainMethod As String, _
                                    ByVal endMethod As String, _
                                     ByVal supportingMethods As String, _
                                    ByVal endClass As String, _
                                    Optional ByVal staticImports As String = "") As String
        Dim sb As New StringBuilder
        Try
            With sb

                ' Static imports go first because Visual Basic requires Imports statements before
                ' any type declaration.
                .AppendLine(staticImports)
                .AppendLine(classImports)
                .AppendLine(beginClass)
                .AppendLine(beginMethod)
                .AppendLine(mainMethod)
                .AppendLine(endMethod)
                .AppendLine(supportingMethods)
                .AppendLine(endClass)
            End With

            Return sb.ToString

        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Loads the template pieces for scriptType from DI_Script_Data_T into the class fields. When
    ''' no row matches, the name, implements, public method and end method fields stay empty.
    ''' Database errors are logged and rethrown.
    ''' </summary>
    Public Sub LoadScriptData(ByVal scriptType As ScriptType)
        Dim ds As DataSet
        Dim sd As CServerData = Nothing

        ds = Nothing
        Try
            _className = ""
            _classImplements = ""
            _classPublicMethod = ""
            _classEndMethod = ""

            'GetDataSet
            sd = New CServerData(True, "")
            ' The enum is sent as its integer, so ScriptType.ActionScript queries Script_ID = 2.
            ds = sd.GetDataSet("SELECT * FROM DI_Script_Data_T WHERE Script_ID = " & CInt(scriptType))

            If ds.Tables.Count > 0 AndAlso _
                ds.Tables(0).Rows.Count > 0 Then

                ' The loop exits after the first row, so if several rows share a Script_ID only
                ' the first one returned is used.
                For Each dr As DataRow In ds.Tables(0).Rows
                    'if we have data then use the first row
                    _classStaticImports = SplitData(dr("Script_Class_Static_Imports_VC"))
                    _className = dr("Script_Class_Name_VC")
                    _classImplements = dr("Script_Class_Implements_VC")
                    _classPublicMethod = dr("Script_Public_Method_Name_VC")
                    _classEndMethod = dr("Script_End_Method_VC")
                    _log.Debug("Script data loaded")
                    Exit For
                Next
            Else
                'no data found
                _log.Debug("No script data to found")
            End If


        Catch ex As Exception
            _log.Error("CScripting.LoadScriptData", ex)
            Throw
        Finally
            sd = Nothing
            If Not ds Is Nothing Then
                ds.Dispose()
                ds = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Scans the assembly's types in the order GetTypes returns them and creates the first one that
    ''' has an interface with the given name, compared case-insensitively. It returns Nothing when
    ''' no type matches.
    ''' </summary>
    Public Function FindInterface(ByVal DLL As Assembly, ByVal InterfaceName As String) As Object
        Dim F As Type
        For Each F In DLL.GetTypes
            If Not F.GetInterface(InterfaceName, True) Is Nothing Then
                ' CreateInstance needs a public parameterless constructor, so a matching type
                ' without one makes this call throw.
                Return DLL.CreateInstance(F.FullName)
            End If
        Next
        Return Nothing
    End Function
#End Region

#Region "   Non Public methods"

    Private Function CompileScript(ByVal Source As String, ByVal Reference As String, ByVal Language As Languages) As CompilerResults
        Dim Provider As CodeDomProvider = Nothing
        Try
            Select Case Language
                Case Languages.VB
                    Provider = New VBCodeProvider
                Case Languages.CSharp
                    Provider = New CSharpCodeProvider
            End Select
            Return CompileAssembly(Source, Reference, Provider)
        Catch ex As Exception
            _log.Error("CScripting.CompileScript", ex)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Builds a class library from one source string, using the optional reference plus a fixed
    ''' list of framework assemblies. It returns the compiler results without inspecting them.
    ''' </summary>
    Private Function CompileAssembly(ByVal Source As String, ByVal Reference As String, ByVal Provider As CodeDomProvider) As CompilerResults
        Dim Params As New CompilerParameters
        Dim R As CompilerResults
        Try

            With Params
                .GenerateExecutable = False
                ' With GenerateInMemory off, the library is written to a temporary file, and
                ' CompiledAssembly loads it from there when the callers read it.
                .GenerateInMemory = False
                .IncludeDebugInformation = False
                'add interfaces ref
                If Not Reference Is Nothing AndAlso Reference.Length <> 0 Then .ReferencedAssemblies.Add(Reference)
                'add System ref
                .ReferencedAssemblies.Add("mscorlib.dll")
                ' Framework references are bare file names, which the compiler resolves from the
                ' framework directory, so scripts can use these libraries without declaring
                ' references.
                .ReferencedAssemblies.Add("System.dll")
                .ReferencedAssemblies.Add("System.Configuration.dll")
                .ReferencedAssemblies.Add("System.Configuration.Install.dll")
                .ReferencedAssemblies.Add("System.Data.dll")
                .ReferencedAssemblies.Add("System.Data.OracleClient.dll")
                .ReferencedAssemblies.Add("System.Data.SqlXml.dll")
                .ReferencedAssemblies.Add("System.Deployment.dll")
                .ReferencedAssemblies.Add("System.Design.dll")
                .ReferencedAssemblies.Add("System.DirectoryServices.dll")
                .ReferencedAssemblies.Add("System.DirectoryServices.Protocols.dll")
                .ReferencedAssemblies.Add("System.Drawing.dll")
                .ReferencedAssemblies.Add("System.Drawing.Design.dll")
                .ReferencedAssemblies.Add("System.EnterpriseServices.dll")
                .ReferencedAssemblies.Add("System.Management.dll")
                .ReferencedAssemblies.Add("System.Messaging.dll")
                .ReferencedAssemblies.Add("System.Runtime.Remoting.dll")
                .ReferencedAssemblies.Add("System.Runtime.Serialization.Formatters.Soap.dll")
                .ReferencedAssemblies.Add("System.Security.dll")
                .ReferencedAssemblies.Add("System.ServiceProcess.dll")
                .ReferencedAssemblies.Add("System.Transactions.dll")
                .ReferencedAssemblies.Add("System.Web.dll")
                .ReferencedAssemblies.Add("System.Web.Mobile.dll")
                .ReferencedAssemblies.Add("System.Web.RegularExpressions.dll")
                .ReferencedAssemblies.Add("System.Web.Services.dll")
                .ReferencedAssemblies.Add("System.Windows.Forms.dll")
                .ReferencedAssemblies.Add("System.Xml.dll")
                .ReferencedAssemblies.Add("Microsoft.VisualBasic.dll")
            End With
            ' Compile problems do not raise exceptions; they come back in R.Errors. That
            ' collection also holds warnings, so a warning alone makes the public methods report
            ' failure.
            R = Provider.CompileAssemblyFromSource(Params, New String() {Source})
            Return R
        Catch ex As Exception
            _log.Error("CScripting.CompileAssembly", ex)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Turns a '^'-delimited value into one entry per line. For example, "Imports A^Imports B"
    ''' becomes "Imports A" and "Imports B", each followed by a line break.
    ''' </summary>
    Private Function SplitData(ByVal data As String) As String
        'this will split the line item on the '^' character and
        'will build a string to return
        Dim sb As StringBuilder = Nothing
        Dim lines() As String

        Try
            lines = data.Split("^"c)
            If lines.Length > 1 Then
                sb = New StringBuilder

                For i As Integer = 0 To lines.Length - 1
                    sb.AppendLine(lines(i))
                Next
                Return sb.ToString
            Else
                ' A value with no '^' comes back unchanged and without a trailing line break. In
                ' the split case, a trailing '^' yields an extra blank line.
                Return data
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

End Class
