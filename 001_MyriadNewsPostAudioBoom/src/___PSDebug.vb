#Region "Imports Statements"

Imports System.IO
Imports System.Text
Imports System.Reflection
Imports System.Diagnostics
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports System.Threading
Imports System.Runtime.InteropServices

#End Region

''' <summary>
''' THIS CLASS IS SIMPLE TO LOG FUNCTION CALLS ON "ENTER" AND "EXIT" EVENTS
''' 
''' SETTINGS:
''' ----------------------------------------------------------------------------
''' 
'''     HKLM\Software\PrinoVik
'''     Add a DWORD value named "DebugMode"
'''     Assign it one of the DebugMode levels (Off, Normal, Informative, Verbose)
'''
'''     Optionally, you can also add a string value to define where the log files
'''     are to be stored.
'''     
'''         HKLM\Software\PrinoVik
'''         Add a STRING value named "DebugPath"
'''         Assign it a string value containing a path
'''         
'''     If no string value is given, the path will default to [Your Windows Drive]:\DebugFiles\        
'''
'''     If the path given does not exist, it will be created, if possible
'''
''' FILE CREATED:
''' ------------------------------------------------
'''      File will be created in the log folder, named:
'''      [Assembly name].[CustomFilePart].[YYYYMMDD].log
'''
''' FILE CONTENTS
''' ------------------------------------------------
'''     Time, Working Set, Paged Memory Size, thread count, then the indented message
''' 
''' </summary>
''' <remarks></remarks>
Friend Class ___PSDebug

    '               PRIVATE MEMBERS
    '               =====================================================

    Private Const INDENT_SIZE As Integer = 4
    ''' <summary>
    ''' All state is shared, so there is one log configuration per process. A later InitDebug call
    ''' replaces it.
    ''' </summary>
    Private Shared mCustomFilePart As String
    Private Shared mFilePath As New StringBuilder("")
    Private Shared mIndentLevel As Long = 0
    Private Shared _DebugEnabled As Boolean = False
    Private Shared _DebugMode As DebugMode = DebugMode.Off


    '               PUBLIC PROPERTIES
    '               =====================================================

    ''' <summary>
    ''' True if Debugging is Enabled
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DebugEnabled As Boolean
        Get
            Return _DebugEnabled
        End Get
    End Property


    '               Public Sub ...
    '               =====================================================

    ''' <summary>
    ''' Defines debugging parameters, 
    ''' the default folder is created as:
    ''' X:\DebugFiles where X:\ is your Windows Drive from the WINDIR environment variable
    ''' </summary>
    ''' <param name="CustomFilePart">[IN] String will be appended to created filename as part of the name, giving the debug file you wish</param>
    ''' <param name="bCommandLineDebug">[OPTIONAL|IN] Optional paramter, sets debugging regardless of registry settings</param>
    Public Shared Sub InitDebug(ByRef CustomFilePart As String, Optional ByRef bCommandLineDebug As Boolean = False)
        ' Reset here so that a repeated InitDebug does not append a second folder to the old path.
        mFilePath = New StringBuilder("")
        Dim DebugPath As String = ""
        ' The first two characters of WINDIR give the drive. For example, C:\Windows gives
        ' C:\DebugFiles.
        Dim DefaultDebugPath As String = Left(Environment.GetEnvironmentVariable("WINDIR"), 2) & "\DebugFiles"

        Using AppReg As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\PrinoVik")
            ' The command-line flag wins over the registry and forces Normal. With neither flag
            ' nor key, the values from an earlier call carry over.
            If bCommandLineDebug Then
                _DebugMode = DebugMode.Normal
                _DebugEnabled = True
            ElseIf Not AppReg Is Nothing Then           ' Else get real debug parameters from the registry key
                ' Val accepts whatever type the registry holds. A missing value reads as 0, which
                ' leaves debugging disabled.
                _DebugMode = CType(Val(AppReg.GetValue("DebugMode", 0)), DebugMode)
                _DebugEnabled = _DebugMode > 0
            End If

            '       IF DEBUGGING IS TURNED ON, GET THE PATH TO THE DEBUGGING FOLDER
            If _DebugEnabled Then
                If Not AppReg Is Nothing Then               ' Registry was Open
                    DebugPath = AppReg.GetValue("DebugPath", "")

                    If String.IsNullOrEmpty(DebugPath) Then
                        DebugPath = DefaultDebugPath
                    End If
                Else
                    DebugPath = DefaultDebugPath
                End If

                mFilePath.Append(DebugPath)

                ' The trailing backslash makes the assembly name appended later a file-name prefix
                ' inside the folder, not part of the folder name.
                If Not mFilePath.ToString.EndsWith("\") Then mFilePath.Append("\")
            End If

            ' If the folder cannot be created, logging is switched off entirely, so Append never
            ' tries to write.
            If _DebugMode > 0 AndAlso Not System.IO.Directory.Exists(mFilePath.ToString) Then
                Try
                    System.IO.Directory.CreateDirectory(mFilePath.ToString)
                Catch ex As Exception
                    _DebugMode = DebugMode.Off
                    _DebugEnabled = False
                End Try
            End If

            '       SAVE CUSTOM FILE PART IN A MEMBER VARIABLE
            '       WE ASSUME THERE ARE NO ISSUES WITH UNDERSCORES, SPACES, AND GARBAGE IN THE STRING

            mCustomFilePart = CustomFilePart

            '   IF DEBUGGING, APPEND THE APPLICATION NAME TO THE LOG FILE PATH

            If _DebugEnabled Then
                Dim AppName As String = ""
                With mFilePath
                    Try
                        ' Falls back to the executing assembly's name. If both lookups fail, the
                        ' file name starts with the custom part or the date.
                        Dim AI As New Microsoft.VisualBasic.ApplicationServices.ApplicationBase
                        AppName = AI.Info.AssemblyName
                    Catch ex As Exception
                        Try
                            AppName = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
                        Catch ex2 As Exception

                        End Try

                    End Try
                    .Append(AppName)
                End With
            End If

            If Not AppReg Is Nothing Then AppReg.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Overloads InitDebug() with the program's command line: a /DEBUG among the arguments sets
    ''' debugging as bCommandLineDebug does.
    ''' </summary>
    Public Shared Sub InitDebug(ByRef CustomFilePart As String, ByVal CommandLineArgs As List(Of String))
        InitDebug(CustomFilePart, CommandLineArgs.Exists(Function(Arg) Arg.ToUpper = "/DEBUG"))
    End Sub

    '               Public Append() Function ...
    '               =====================================================

    ''' <summary>
    ''' Appends a text string to the log file, considering its log mode and comparing it to the DebugMode.
    ''' The text string will be added to the log if the mode argument is less than or equal to
    ''' the debugMode setting.
    ''' </summary>
    ''' <param name="Message">[IN|BYREF] The message string to be appended</param>
    ''' <param name="Mode">[OPTIONAL|IN] The mode of the message; one of DebugMode.Normal, DebugMode.Informative, DebugMode.Verbose</param>
    ''' <param name="Indent">[OPTIONAL|IN] What level to set the text singleline indent; one of DebugIndent.None, DebugIndent.Indent, DebugIndent.Outdent, DebugIndent.ResetIndent</param>
    Public Shared Sub Append(ByRef Message As String, Optional ByVal Mode As DebugMode = DebugMode.Normal, Optional ByVal Indent As DebugIndent = DebugIndent.None)
        ' A higher numeric mode means more detail. A message is written only when its mode does
        ' not exceed the configured mode.
        If Not _DebugEnabled Or _DebugMode = DebugMode.Off Then Exit Sub
        If Mode > _DebugMode Then Exit Sub

        '   GET TIME; SET INITIAL TIME AND APP INFO VARIABLES
        Dim CurrentTime As DateTime = Now
        ' The line is the time, working set and paged memory (each padded to 10), the thread count
        ' (padded to 4), then the indented message. Example: "14:05:09.123   52428800   41943040
        ' 12     Enter App.exe.Save".
        Dim sb As New StringBuilder(CurrentTime.ToString("HH:mm:ss.fff"))  '  << Give stamp
        Dim P As Process = Process.GetCurrentProcess

        '   DO WE NEED TO INDENT OR OUTDENT THE TEXT?
        '   IF WE NEED TO OUTDENT, WE MUST DO IT BEFORE THE MESSAGE IS WRITTEN

        Select Case Indent
            ' Outdent happens before writing so that an Exit line lines up with its Enter line.
            ' Indent happens after writing so that nested lines go deeper. The level never drops
            ' below zero.
            Case DebugIndent.None
            Case DebugIndent.Indent
            Case DebugIndent.Outdent
                ' Decrements only the level that was read as above zero, so two threads can't both
                ' take the last level.
                Dim Level As Long = Interlocked.Read(mIndentLevel)
                Do While Level > 0 AndAlso Interlocked.CompareExchange(mIndentLevel, Level - 1, Level) <> Level
                    Level = Interlocked.Read(mIndentLevel)
                Loop
            Case DebugIndent.ResetIndent
                Interlocked.Exchange(mIndentLevel, 0)
        End Select

        '   CREATE THE PREFIX; WE NEED TO CAPTURE HOW MANY SPACES ARE NEEDED
        '   TO INDENT, ACCORDING TO OUR INDENT LEVEL

        With sb
            .Append(" ").Append(P.WorkingSet64.ToString.PadLeft(10))
            .Append(" ").Append(P.PagedMemorySize64.ToString.PadLeft(10))
            .Append(P.Threads.Count.ToString.PadLeft(4))
            ' Four spaces per level, so level 3 gives 12 spaces.
            .Append(" ").Append(Space(CInt(mIndentLevel) * INDENT_SIZE)).Append(Message)
            .Append(vbNewLine)
        End With
        P.Dispose()

        '   PREPARE THE LOG FILE NAME P-R-O-C-E-S-S    N-A-M-E   C-U-S-T-O-M   
        '                                              F-I-L-E   P-A-R-T  D-ATE
        '   WE USE A STRING BUILDER TO CONCATENATE MULTIPLE STRINGS 
        '   AND CREATE AN OPTIMIZED VARIABLE SIZE STRING WITHOUT SO
        '   MANY MEMORY COPIES.

        Dim FN As New StringBuilder(mFilePath.ToString)

        With FN
            ' A blank custom part is left out rather than producing two dots in a row.
            If mCustomFilePart.Trim.Length > 0 Then
                .Append(".")
                .Append(mCustomFilePart)
            End If
            ' Result: <folder>\<assembly>.<part>.yyyyMMdd.log. The date comes from a second Now,
            ' so a line stamped just before midnight can land in the next day's file.
            .Append(".").Append(Now.ToString("yyyyMMdd")).Append(".log")
        End With

        Try
            ' Each call opens, appends to and closes the file. Write errors are dropped so that
            ' logging never disturbs the caller.
            File.AppendAllText(FN.ToString, sb.ToString)
        Catch ex As Exception
            ' Catch, but do not report
        End Try


        '   INCREASE INDENT LEVEL IF WE ARE TO INDENT
        If Indent = DebugIndent.Indent Then
            Interlocked.Increment(mIndentLevel)
        End If

        ' Wrapping at 100 caps the padding at 400 spaces when nesting gets out of balance.
        If mIndentLevel > 100 Then
            mIndentLevel = 0
        End If

    End Sub

    '               Public Enter() Method
    '               =====================================================

    ''' <summary>
    ''' Logs entering the calling method in mode Normal and increases the indentation
    ''' </summary>
    Public Shared Sub EnterMethod()
        If _DebugEnabled Then
            ' Frame 0 is this method and frame 1 is its caller. Module.Name is the module's file
            ' name, not the type.
            Dim CallingMethod As MethodBase = New StackTrace().GetFrame(1).GetMethod
            Dim Msg As String = "Enter " & CallingMethod.Module.Name & "." & CallingMethod.Name
            Append(Msg, DebugMode.Normal, DebugIndent.Indent)
        End If
    End Sub

    ''' <summary>
    ''' Overloads EnterMethod() adding the mode
    ''' 
    ''' Logs and increases the method indentation
    ''' </summary>
    ''' <param name="mode">[IN] Enter the mode</param>
    Public Shared Sub EnterMethod(ByRef mode As DebugMode)
        ' The level is checked before the stack walk, so a message that would be dropped costs
        ' nothing. The overloads without a mode leave that filter to Append.
        If _DebugEnabled AndAlso _DebugMode >= mode Then
            Dim CallingMethod As MethodBase = New StackTrace().GetFrame(1).GetMethod
            Dim Msg As String = "Enter " & CallingMethod.Module.Name & "." & CallingMethod.Name
            Append(Msg, mode, DebugIndent.Indent)
        End If
    End Sub

    ''' <summary>
    ''' Overloads EnterMethod() adding a message
    ''' 
    ''' Enters a method, passing a params string
    ''' </summary>
    ''' <param name="appendMessage"></param>
    ''' <remarks>a string of this type: "paramname = paramvalue, param3name = param3value" and so forth</remarks>
    Public Shared Sub EnterMethod(ByRef appendMessage As String)
        If _DebugEnabled Then
            Dim CallingMethod As MethodBase = New StackTrace().GetFrame(1).GetMethod
            Dim Msg As String = "Enter " & CallingMethod.Module.Name & "." & CallingMethod.Name & " " & appendMessage
            Append(Msg, DebugMode.Normal, DebugIndent.Indent)
        End If
    End Sub

    ''' <summary>
    ''' Overloads EnterMethod() adding its mode and a message
    ''' 
    ''' Enters a method, adding its mode, and passing a params string
    ''' </summary>
    ''' <param name="mode">Debug mode to set this message to</param>
    ''' <param name="appendMessage">Params string</param>
    ''' <remarks>a string of this type: "paramname = paramvalue, param3name = param3value" and so forth</remarks>
    Public Shared Sub EnterMethod(ByRef mode As DebugMode, ByRef appendMessage As String)
        If _DebugEnabled AndAlso _DebugMode >= mode Then
            Dim CallingMethod As MethodBase = New StackTrace().GetFrame(1).GetMethod
            Dim Msg As String = "Enter " & CallingMethod.Module.Name & "." & CallingMethod.Name & " " & appendMessage
            Append(Msg, mode, DebugIndent.Indent)
        End If
    End Sub

    '               Public Exit() Method
    '               =====================================================

    ''' <summary>
    ''' Exits a method
    ''' </summary>
    Public Shared Sub ExitMethod()
        If _DebugEnabled Then
            Dim CallingMethod As MethodBase = New StackTrace().GetFrame(1).GetMethod
            Dim Msg As String = "Exit " & CallingMethod.Module.Name & "." & CallingMethod.Name
            Append(Msg, DebugMode.Normal, DebugIndent.Outdent)
        End If
    End Sub

    ''' <summary>
    ''' Overloads ExitMethod() adding mode
    ''' </summary>
    ''' <param name="mode"></param>
    Public Shared Sub ExitMethod(ByRef mode As DebugMode)
        If _DebugEnabled AndAlso _DebugMode >= mode Then
            Dim CallingMethod As MethodBase = New StackTrace().GetFrame(1).GetMethod
            Dim Msg As String = "Exit " & CallingMethod.Module.Name & "." & CallingMethod.Name
            Append(Msg, mode, DebugIndent.Outdent)
        End If
    End Sub

    ''' <summary>
    ''' Exits a method, passing a Params string.
    ''' This version of ExitMethod is helpful when you need to pass a return value as you are exiting
    ''' </summary>
    ''' <param name="appendMessage">a string of this type: "paramname = paramvalue, param3name = param3value" and so forth</param>
    ''' <remarks>Mode = DebugMode.Normal by default
    ''' Another ExitMethod method overload takes modes; the default appends in mode normal  
    ''' </remarks>
    Public Shared Sub ExitMethod(ByRef appendMessage As String)
        If _DebugEnabled Then
            Dim CallingMethod As MethodBase = New StackTrace().GetFrame(1).GetMethod
            Dim Msg As String = "Exit " & CallingMethod.Module.Name & "." & CallingMethod.Name & " " & appendMessage
            Append(Msg, DebugMode.Normal, DebugIndent.Outdent)
        End If
    End Sub

    ''' <summary>
    ''' Exits a method, passing a Params string, indicating mode
    ''' This version of ExitMethod is helpful when you need to pass a return value as you are exiting
    ''' </summary>
    ''' <param name="appendMessage">a string of this type: "paramname = paramvalue, param3name = param3value" and so forth</param>
    '''<param name="mode">Mode to set this message to</param>
    Public Shared Sub ExitMethod(ByRef mode As DebugMode, ByRef appendMessage As String)
        If _DebugEnabled AndAlso _DebugMode >= mode Then
            Dim CallingMethod As MethodBase = New StackTrace().GetFrame(1).GetMethod
            Dim Msg As String = "Exit " & CallingMethod.Module.Name & "." & CallingMethod.Name & " " & appendMessage
            Append(Msg, mode, DebugIndent.Outdent)
        End If
    End Sub

    '                   Public ReportError Function 1 of 2
    '               =====================================================

    ''' <summary>
    ''' Given an error phrase, an Exception object and a silent mode indicator,
    ''' reports the prompt and the error in a message box, unless silentMode = true.
    ''' </summary>
    ''' <param name="prompt">[IN] A word, phrase or sentence describing the activity or task which experienced an error</param>
    ''' <param name="ex">[IN] An Exception object which holds information for crafting the error message</param>
    ''' <param name="silentMode">[IN] True to force this error to not report to a dialog, False to display a dialog</param>
    ''' <returns>A string holding the title of the fully constructed error message</returns>
    ''' <remarks>The returned description object is appended to the debug file!</remarks>
    Public Shared Function ReportError(ByVal prompt As String, Optional ByVal ex As Exception = Nothing, Optional silentMode As Boolean = False) As String
        ' Only the exception's message is reported. Its stack trace and inner exceptions are not.
        If ex IsNot Nothing Then
            Dim description As String = ex.Message
            Return ReportError2(prompt, description, silentMode)
        Else
            Return ReportError2(prompt, "", silentMode)
        End If
    End Function

    '                   Public ReportError Function 2 of 2
    '               =====================================================

    ''' <summary>
    ''' Given an error phrase, an error description and a silent mode indicator,
    ''' reports the prompt and the error in a message box, unless silentMode = true.
    ''' </summary>
    ''' <param name="prompt">[IN] A word, phrase or sentence describing the activity or task which experienced an error</param>
    ''' <param name="description">[IN] The error's exact description, often letter-for-letter reported as the report title</param>
    ''' <param name="silentMode">[IN] True to force this error to not report to a dialog, False to display a dialog</param>
    ''' <returns>A string holding the title of the fully constructed error message</returns>
    ''' <remarks>The returned Return object is already appended to the debug file!</remarks>
    Public Shared Function ReportError2(ByVal prompt As String, ByVal description As String, ByVal silentMode As Boolean) As String
        '                   VERIFY INPUT
        '               ----------------------------------------------
        '   REMOVE EXTRA SPACES
        prompt = prompt.Trim
        description = description.Trim

        Dim Title As String
        ' Any non-empty description is quoted after a blank line. Example: "saving" and "Access
        ' denied" give There was a problem saving and the error's description was reported as :,
        ' then "Access denied".
        If description > "" Then
            Title = "There was a problem " & prompt & " and the error's description was reported as : " & vbLf & vbLf & """" & description & """"
        Else
            ' The title is logged in Normal mode whether or not the dialog is shown, and is
            ' returned to the caller.
            Title = "There was a problem " & prompt
        End If


        '                   STEP 1: Show 
        '               ----------------------------------------------

        If Not silentMode Then MessageBox.Show(Title, Nothing, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)


        '                   STEP 2: Log 
        '               ----------------------------------------------
        Append(Title)


        '                   STEP 3: RETURN
        '               ----------------------------------------------
        Return Title

    End Function

End Class
