' Sets up the VB6 compatibility library for this application and holds the shared objects that the
' rest of the program reaches through this module. The module's shared constructor configures and
' initializes the library once, before any non-constant member is first used, and
' EnsureVB6LibraryInitialization lets a caller force that step early. App6, Screen6, Forms6,
' Printers6, Printer6 and the many DefInstance properties build their object on first read and
' return that same instance from then on, so every caller works with one module-wide copy
' (Printer6 alone can be replaced through its setter). The LoadRes functions turn a VB6-style
' resource request into a prefixed name and resolve it through a single ResourceManager in
' GetResourceFromID.
Option Explicit On

Imports CodeArchitects.VB6Library

Module VisualBasic6_Support
  ''' <summary>
  ''' Unlike its neighbours this is a writable field rather than a Const, so any code can reassign
  ''' it while the program runs; its initial value is set when the module's type initializer runs.
  ''' </summary>
  Public APP6_HELPFILE As String = "e4wmin.chm"
  Public Const APP6_HELPCONTEXTID As Integer = 0
  ''' <summary>
  ''' Besides being public, this title is handed to the library as the DDE application title in the
  ''' shared constructor.
  ''' </summary>
  Public Const APP6_TITLE As String = "retproj"
  Private Const APP6_UNIQUEID As Long = 1454905225243470 'This value ensures that this library can be used side-by-side with another copy (VB6Library.dll vs. ThisApp.vb.dll)

  ''' <summary>
  ''' Acts as the module's shared constructor: it runs once, before the first use of any method,
  ''' property or non-constant field of the module. Constants are copied into the calling code at
  ''' compile time, so reading only APP6_TITLE or APP6_HELPCONTEXTID does not trigger it.
  ''' </summary>
  Sub New()
    ' This setting is assigned ahead of InitializeLibrary on the next line, and DDEAppTitle after
    ' it; keep any new settings in a deliberate position relative to that call.
    VB6Config.ParseAssembliesAtStartup = False
    ' Receives the live OpenForms collection rather than a snapshot, so forms opened later are
    ' still part of what the library is given, together with the application info and the unique
    ' id constant above.
    VB6SpecialMethods.InitializeLibrary(System.Windows.Forms.Application.OpenForms, My.Application.Info, Nothing, CultureInfoBehavior.TakeFromVB6App, APP6_UNIQUEID)
    VB6Config.DDEAppTitle = APP6_TITLE
  End Sub
  ''' <summary>
  ''' Has no body: calling it only guarantees that the shared constructor above has already run,
  ''' which is useful at startup before touching library code that does not go through this module.
  ''' </summary>
  Public Sub EnsureVB6LibraryInitialization()
  End Sub

  Private m_App6 As VB6App
  Public ReadOnly Property App6() As VB6App
    Get
      ' Created on first read and then kept for the life of the process. GetExecutingAssembly here
      ' always yields the assembly that contains this module, whichever assembly the caller lives
      ' in.
      If m_App6 Is Nothing Then
        m_App6 = New VB6App(Reflection.Assembly.GetExecutingAssembly, My.Application.Info)
      End If
      Return m_App6
    End Get
  End Property

  Private m_Screen6 As VB6Screen
  Public ReadOnly Property Screen6() As VB6Screen
    Get
      If m_Screen6 Is Nothing Then
        m_Screen6 = New VB6Screen(Reflection.Assembly.GetExecutingAssembly)
      End If
      Return m_Screen6
    End Get
  End Property

  Private m_Forms6 As VB6Forms
  Public ReadOnly Property Forms6() As VB6Forms
    Get
      If m_Forms6 Is Nothing Then
        ' Gets the same live OpenForms collection that InitializeLibrary received, so both views
        ' of the open forms stay in step.
        m_Forms6 = New VB6Forms(Reflection.Assembly.GetExecutingAssembly, System.Windows.Forms.Application.OpenForms)
      End If
      Return m_Forms6
    End Get
  End Property

  Private m_Printer6 As VB6Printer
  Public Property Printer6() As VB6Printer
    Get
      ' Lazily created with the parameterless constructor unless the setter below has already
      ' stored another instance, in which case that one is returned.
      If m_Printer6 Is Nothing Then
        m_Printer6 = New VB6Printer
      End If
      Return m_Printer6
    End Get
    Set(ByVal value As VB6Printer)
      ' Nothing is rejected with an ArgumentException, not an ArgumentNullException, so handlers
      ' that catch only the latter will miss it.
      If value Is Nothing Then
        Throw New ArgumentException("Printer can't be Nothing")
      End If
      ' Assigning the object that is already current returns at once, leaving both the field and
      ' PrinterObject untouched.
      If m_Printer6 Is value Then Return

      m_Printer6 = value
      value.PrinterObject = Nothing 'when we re-assign the Printer object, we want to make sure we free the "old" object
    End Set
  End Property

  Private m_Printers6 As VB6Printers
  Public ReadOnly Property Printers6() As VB6Printers
    Get
      ' Like the other lazy properties, there is no setter and no reset, so the first instance
      ' created here is the one every later caller sees.
      If m_Printers6 Is Nothing Then
        m_Printers6 = New VB6Printers
      End If
      Return m_Printers6
    End Get
  End Property

  ''' <summary>
  ''' Each DefInstance property from here on follows one pattern: the backing field starts as
  ''' Nothing, the first read creates the object with its parameterless constructor, and every later
  ''' read returns that same object, giving each class a single shared default instance.
  ''' </summary>
  Public ReadOnly Property lib_3libbase_clsBaseINI_DefInstance() As lib_3libbase.clsBaseINI
    Get
      If m_lib_3libbase_clsBaseINI_DefInstance Is Nothing Then m_lib_3libbase_clsBaseINI_DefInstance = New lib_3libbase.clsBaseINI
      Return m_lib_3libbase_clsBaseINI_DefInstance
    End Get
  End Property
  ''' <summary>
  ''' Declared after its property, which VB allows; it is written only by the getter above, so it
  ''' stays Nothing until that property is first read.
  ''' </summary>
  Private m_lib_3libbase_clsBaseINI_DefInstance As lib_3libbase.clsBaseINI

  Public ReadOnly Property lib_3libbase_clsBaseDATETIME_DefInstance() As lib_3libbase.clsBaseDATETIME
    Get
      If m_lib_3libbase_clsBaseDATETIME_DefInstance Is Nothing Then m_lib_3libbase_clsBaseDATETIME_DefInstance = New lib_3libbase.clsBaseDATETIME
      Return m_lib_3libbase_clsBaseDATETIME_DefInstance
    End Get
  End Property
  Private m_lib_3libbase_clsBaseDATETIME_DefInstance As lib_3libbase.clsBaseDATETIME

  Public ReadOnly Property lib_3libbase_clsBaseCONST_DefInstance() As lib_3libbase.clsBaseCONST
    Get
      If m_lib_3libbase_clsBaseCONST_DefInstance Is Nothing Then m_lib_3libbase_clsBaseCONST_DefInstance = New lib_3libbase.clsBaseCONST
      Return m_lib_3libbase_clsBaseCONST_DefInstance
    End Get
  End Property
  Private m_lib_3libbase_clsBaseCONST_DefInstance As lib_3libbase.clsBaseCONST

  Public ReadOnly Property lib_3libbase_clsBaseEDNCONST_DefInstance() As lib_3libbase.clsBaseEDNCONST
    Get
      If m_lib_3libbase_clsBaseEDNCONST_DefInstance Is Nothing Then m_lib_3libbase_clsBaseEDNCONST_DefInstance = New lib_3libbase.clsBaseEDNCONST
      Return m_lib_3libbase_clsBaseEDNCONST_DefInstance
    End Get
  End Property
  Private m_lib_3libbase_clsBaseEDNCONST_DefInstance As lib_3libbase.clsBaseEDNCONST

  Public ReadOnly Property lib_3libbase_clsWINDOWS_DefInstance() As lib_3libbase.clsWINDOWS
    Get
      If m_lib_3libbase_clsWINDOWS_DefInstance Is Nothing Then m_lib_3libbase_clsWINDOWS_DefInstance = New lib_3libbase.clsWINDOWS
      Return m_lib_3libbase_clsWINDOWS_DefInstance
    End Get
  End Property
  Private m_lib_3libbase_clsWINDOWS_DefInstance As lib_3libbase.clsWINDOWS

  Public ReadOnly Property lib_3libbase_clsBaseDATE_DefInstance() As lib_3libbase.clsBaseDATE
    Get
      If m_lib_3libbase_clsBaseDATE_DefInstance Is Nothing Then m_lib_3libbase_clsBaseDATE_DefInstance = New lib_3libbase.clsBaseDATE
      Return m_lib_3libbase_clsBaseDATE_DefInstance
    End Get
  End Property
  Private m_lib_3libbase_clsBaseDATE_DefInstance As lib_3libbase.clsBaseDATE

  Public ReadOnly Property lib_3libbase_clsTIME_DefInstance() As lib_3libbase.clsTIME
    Get
      If m_lib_3libbase_clsTIME_DefInstance Is Nothing Then m_lib_3libbase_clsTIME_DefInstance = New lib_3libbase.clsTIME
      Return m_lib_3libbase_clsTIME_DefInstance
    End Get
  End Property
  Private m_lib_3libbase_clsTIME_DefInstance As lib_3libbase.clsTIME

  Public ReadOnly Property lib_3libbase_clsBaseFILE_DefInstance() As lib_3libbase.clsBaseFILE
    Get
      If m_lib_3libbase_clsBaseFILE_DefInstance Is Nothing Then m_lib_3libbase_clsBaseFILE_DefInstance = New lib_3libbase.clsBaseFILE
      Return m_lib_3libbase_clsBaseFILE_DefInstance
    End Get
  End Property
  Private m_lib_3libbase_clsBaseFILE_DefInstance As lib_3libbase.clsBaseFILE

  Public ReadOnly Property lib_3libbase_clsBaseCOM_DefInstance() As lib_3libbase.clsBaseCOM
    Get
      If m_lib_3libbase_clsBaseCOM_DefInstance Is Nothing Then m_lib_3libbase_clsBaseCOM_DefInstance = New lib_3libbase.clsBaseCOM
      Return m_lib_3libbase_clsBaseCOM_DefInstance
    End Get
  End Property
  Private m_lib_3libbase_clsBaseCOM_DefInstance As lib_3libbase.clsBaseCOM

  Public ReadOnly Property lib_3enum10_clsINIconst_DefInstance() As lib_3enum10.clsINIconst
    Get
      If m_lib_3enum10_clsINIconst_DefInstance Is Nothing Then m_lib_3enum10_clsINIconst_DefInstance = New lib_3enum10.clsINIconst
      Return m_lib_3enum10_clsINIconst_DefInstance
    End Get
  End Property
  Private m_lib_3enum10_clsINIconst_DefInstance As lib_3enum10.clsINIconst

  ''' <summary>
  ''' Two DefInstance properties of different classes never share an object, even when their names
  ''' look related; each has its own backing field.
  ''' </summary>
  Public ReadOnly Property lib_3libbase_clsRETINI_DefInstance() As lib_3libbase.clsRETINI
    Get
      If m_lib_3libbase_clsRETINI_DefInstance Is Nothing Then m_lib_3libbase_clsRETINI_DefInstance = New lib_3libbase.clsRETINI
      Return m_lib_3libbase_clsRETINI_DefInstance
    End Get
  End Property
  Private m_lib_3libbase_clsRETINI_DefInstance As lib_3libbase.clsRETINI

  Public ReadOnly Property lib_3enum10_clsRETINIconst_DefInstance() As lib_3enum10.clsRETINIconst
    Get
      If m_lib_3enum10_clsRETINIconst_DefInstance Is Nothing Then m_lib_3enum10_clsRETINIconst_DefInstance = New lib_3enum10.clsRETINIconst
      Return m_lib_3enum10_clsRETINIconst_DefInstance
    End Get
  End Property
  Private m_lib_3enum10_clsRETINIconst_DefInstance As lib_3enum10.clsRETINIconst

  Public ReadOnly Property lib_3libbase_ControlList_DefInstance() As lib_3libbase.ControlList
    Get
      If m_lib_3libbase_ControlList_DefInstance Is Nothing Then m_lib_3libbase_ControlList_DefInstance = New lib_3libbase.ControlList
      Return m_lib_3libbase_ControlList_DefInstance
    End Get
  End Property
  Private m_lib_3libbase_ControlList_DefInstance As lib_3libbase.ControlList

  Public ReadOnly Property lib_3libbase_clsAPPID_DefInstance() As lib_3libbase.clsAPPID
    Get
      If m_lib_3libbase_clsAPPID_DefInstance Is Nothing Then m_lib_3libbase_clsAPPID_DefInstance = New lib_3libbase.clsAPPID
      Return m_lib_3libbase_clsAPPID_DefInstance
    End Get
  End Property
  Private m_lib_3libbase_clsAPPID_DefInstance As lib_3libbase.clsAPPID

  Public ReadOnly Property lib_3enum10_clsCOMconst_DefInstance() As lib_3enum10.clsCOMconst
    Get
      If m_lib_3enum10_clsCOMconst_DefInstance Is Nothing Then m_lib_3enum10_clsCOMconst_DefInstance = New lib_3enum10.clsCOMconst
      Return m_lib_3enum10_clsCOMconst_DefInstance
    End Get
  End Property
  Private m_lib_3enum10_clsCOMconst_DefInstance As lib_3enum10.clsCOMconst

  ''' <summary>
  ''' The native-method wrapper classes get a shared instance the same way as the other classes,
  ''' created on first read.
  ''' </summary>
  Public ReadOnly Property lib_3enum10_clsNativeMethodsUser32_DefInstance() As lib_3enum10.clsNativeMethodsUser32
    Get
      If m_lib_3enum10_clsNativeMethodsUser32_DefInstance Is Nothing Then m_lib_3enum10_clsNativeMethodsUser32_DefInstance = New lib_3enum10.clsNativeMethodsUser32
      Return m_lib_3enum10_clsNativeMethodsUser32_DefInstance
    End Get
  End Property
  Private m_lib_3enum10_clsNativeMethodsUser32_DefInstance As lib_3enum10.clsNativeMethodsUser32

  Public ReadOnly Property lib_3libbase_clsBaseLANG_DefInstance() As lib_3libbase.clsBaseLANG
    Get
      If m_lib_3libbase_clsBaseLANG_DefInstance Is Nothing Then m_lib_3libbase_clsBaseLANG_DefInstance = New lib_3libbase.clsBaseLANG
      Return m_lib_3libbase_clsBaseLANG_DefInstance
    End Get
  End Property
  Private m_lib_3libbase_clsBaseLANG_DefInstance As lib_3libbase.clsBaseLANG

  Public ReadOnly Property lib_3libbase_clsXLTSTNO_DefInstance() As lib_3libbase.clsXLTSTNO
    Get
      If m_lib_3libbase_clsXLTSTNO_DefInstance Is Nothing Then m_lib_3libbase_clsXLTSTNO_DefInstance = New lib_3libbase.clsXLTSTNO
      Return m_lib_3libbase_clsXLTSTNO_DefInstance
    End Get
  End Property
  Private m_lib_3libbase_clsXLTSTNO_DefInstance As lib_3libbase.clsXLTSTNO

  Public ReadOnly Property lib_3libbase_clsBaseThemes_DefInstance() As lib_3libbase.clsBaseThemes
    Get
      If m_lib_3libbase_clsBaseThemes_DefInstance Is Nothing Then m_lib_3libbase_clsBaseThemes_DefInstance = New lib_3libbase.clsBaseThemes
      Return m_lib_3libbase_clsBaseThemes_DefInstance
    End Get
  End Property
  Private m_lib_3libbase_clsBaseThemes_DefInstance As lib_3libbase.clsBaseThemes

  Public ReadOnly Property lib_3libbase_clsBaseEXEC_DefInstance() As lib_3libbase.clsBaseEXEC
    Get
      If m_lib_3libbase_clsBaseEXEC_DefInstance Is Nothing Then m_lib_3libbase_clsBaseEXEC_DefInstance = New lib_3libbase.clsBaseEXEC
      Return m_lib_3libbase_clsBaseEXEC_DefInstance
    End Get
  End Property
  Private m_lib_3libbase_clsBaseEXEC_DefInstance As lib_3libbase.clsBaseEXEC

  Public ReadOnly Property lib_3libbase_clsBaseRESOURCE_DefInstance() As lib_3libbase.clsBaseRESOURCE
    Get
      If m_lib_3libbase_clsBaseRESOURCE_DefInstance Is Nothing Then m_lib_3libbase_clsBaseRESOURCE_DefInstance = New lib_3libbase.clsBaseRESOURCE
      Return m_lib_3libbase_clsBaseRESOURCE_DefInstance
    End Get
  End Property
  Private m_lib_3libbase_clsBaseRESOURCE_DefInstance As lib_3libbase.clsBaseRESOURCE

  Public ReadOnly Property lib_3enum10_clsNativeMethodsGdi32_DefInstance() As lib_3enum10.clsNativeMethodsGdi32
    Get
      If m_lib_3enum10_clsNativeMethodsGdi32_DefInstance Is Nothing Then m_lib_3enum10_clsNativeMethodsGdi32_DefInstance = New lib_3enum10.clsNativeMethodsGdi32
      Return m_lib_3enum10_clsNativeMethodsGdi32_DefInstance
    End Get
  End Property
  Private m_lib_3enum10_clsNativeMethodsGdi32_DefInstance As lib_3enum10.clsNativeMethodsGdi32

  Public ReadOnly Property lib_3enum10_clsNativeMethodsKernel32_DefInstance() As lib_3enum10.clsNativeMethodsKernel32
    Get
      If m_lib_3enum10_clsNativeMethodsKernel32_DefInstance Is Nothing Then m_lib_3enum10_clsNativeMethodsKernel32_DefInstance = New lib_3enum10.clsNativeMethodsKernel32
      Return m_lib_3enum10_clsNativeMethodsKernel32_DefInstance
    End Get
  End Property
  Private m_lib_3enum10_clsNativeMethodsKernel32_DefInstance As lib_3enum10.clsNativeMethodsKernel32

  Public ReadOnly Property lib_3libbase_clsFORMAT_DefInstance() As lib_3libbase.clsFORMAT
    Get
      If m_lib_3libbase_clsFORMAT_DefInstance Is Nothing Then m_lib_3libbase_clsFORMAT_DefInstance = New lib_3libbase.clsFORMAT
      Return m_lib_3libbase_clsFORMAT_DefInstance
    End Get
  End Property
  Private m_lib_3libbase_clsFORMAT_DefInstance As lib_3libbase.clsFORMAT

  Public ReadOnly Property lib_3libbase_clsLOGTERM_DefInstance() As lib_3libbase.clsLOGTERM
    Get
      If m_lib_3libbase_clsLOGTERM_DefInstance Is Nothing Then m_lib_3libbase_clsLOGTERM_DefInstance = New lib_3libbase.clsLOGTERM
      Return m_lib_3libbase_clsLOGTERM_DefInstance
    End Get
  End Property
  Private m_lib_3libbase_clsLOGTERM_DefInstance As lib_3libbase.clsLOGTERM

  Public ReadOnly Property lib_3libbase_clsICON_DefInstance() As lib_3libbase.clsICON
    Get
      If m_lib_3libbase_clsICON_DefInstance Is Nothing Then m_lib_3libbase_clsICON_DefInstance = New lib_3libbase.clsICON
      Return m_lib_3libbase_clsICON_DefInstance
    End Get
  End Property
  Private m_lib_3libbase_clsICON_DefInstance As lib_3libbase.clsICON

  Public ReadOnly Property lib_3enum10_clsNativeMethods3hpac32_DefInstance() As lib_3enum10.clsNativeMethods3hpac32
    Get
      If m_lib_3enum10_clsNativeMethods3hpac32_DefInstance Is Nothing Then m_lib_3enum10_clsNativeMethods3hpac32_DefInstance = New lib_3enum10.clsNativeMethods3hpac32
      Return m_lib_3enum10_clsNativeMethods3hpac32_DefInstance
    End Get
  End Property
  Private m_lib_3enum10_clsNativeMethods3hpac32_DefInstance As lib_3enum10.clsNativeMethods3hpac32

  Public ReadOnly Property lib_3enum10_clsNativeMethodsHid_DefInstance() As lib_3enum10.clsNativeMethodsHid
    Get
      If m_lib_3enum10_clsNativeMethodsHid_DefInstance Is Nothing Then m_lib_3enum10_clsNativeMethodsHid_DefInstance = New lib_3enum10.clsNativeMethodsHid
      Return m_lib_3enum10_clsNativeMethodsHid_DefInstance
    End Get
  End Property
  Private m_lib_3enum10_clsNativeMethodsHid_DefInstance As lib_3enum10.clsNativeMethodsHid

  Public ReadOnly Property lib_3libbase_clsBaseENCODE_DefInstance() As lib_3libbase.clsBaseENCODE
    Get
      If m_lib_3libbase_clsBaseENCODE_DefInstance Is Nothing Then m_lib_3libbase_clsBaseENCODE_DefInstance = New lib_3libbase.clsBaseENCODE
      Return m_lib_3libbase_clsBaseENCODE_DefInstance
    End Get
  End Property
  Private m_lib_3libbase_clsBaseENCODE_DefInstance As lib_3libbase.clsBaseENCODE

  Public ReadOnly Property lib_3enum10_clsNativeMethodsSetupapi_DefInstance() As lib_3enum10.clsNativeMethodsSetupapi
    Get
      If m_lib_3enum10_clsNativeMethodsSetupapi_DefInstance Is Nothing Then m_lib_3enum10_clsNativeMethodsSetupapi_DefInstance = New lib_3enum10.clsNativeMethodsSetupapi
      Return m_lib_3enum10_clsNativeMethodsSetupapi_DefInstance
    End Get
  End Property
  Private m_lib_3enum10_clsNativeMethodsSetupapi_DefInstance As lib_3enum10.clsNativeMethodsSetupapi

  Public ReadOnly Property lib_3enum10_clsNativeMethodsWinspool_DefInstance() As lib_3enum10.clsNativeMethodsWinspool
    Get
      If m_lib_3enum10_clsNativeMethodsWinspool_DefInstance Is Nothing Then m_lib_3enum10_clsNativeMethodsWinspool_DefInstance = New lib_3enum10.clsNativeMethodsWinspool
      Return m_lib_3enum10_clsNativeMethodsWinspool_DefInstance
    End Get
  End Property
  Private m_lib_3enum10_clsNativeMethodsWinspool_DefInstance As lib_3enum10.clsNativeMethodsWinspool

  ''' <summary>
  ''' Built in the module's type initializer, with the base name formed from this module's namespace
  ''' plus ".Resources" and looked up in this module's own assembly; all three LoadRes functions
  ''' read through this one manager.
  ''' </summary>
  Private resourceMan As Resources.ResourceManager = New Resources.ResourceManager(GetType(VisualBasic6_Support).Namespace + ".Resources", GetType(VisualBasic6_Support).Assembly)

  ''' <summary>
  ''' The id is prefixed with "str", so LoadResString6(101) looks for "str101" first and then
  ''' "STR101", and only a String result is accepted under the lower-case name.
  ''' </summary>
  Public Function LoadResString6(ByVal id As Object) As String
    Return GetResourceFromID("str", id)
  End Function

  Public Function LoadResPicture6(ByVal id As Object, ByVal resType As Integer) As Object
    ' Choose is 1-based, hence the +1: resType 0 gives "bmp", 1 gives "ico" and 2 gives "cur". For
    ' example, LoadResPicture6(5, 1) looks up "ico5".
    Dim prefix As String = Choose(resType + 1, "bmp", "ico", "cur")
    Return GetResourceFromID(prefix, id)
  End Function

  Public Function LoadResData6(ByVal id As Object, ByVal resType As Object) As Object
    Dim prefix As String = "?"
    ' A string type is used as its own prefix with an underscore appended, so LoadResData6(7,
    ' "CUSTOM") looks up "CUSTOM_7"; such prefixes get no type check in GetResourceFromID.
    If TypeOf resType Is String Then
      prefix = resType.ToString & "_"
    ElseIf IsNumeric(resType.ToString) Then
      prefix = Choose(CInt(resType), "cur", "bmp", "ico", "?", "?", "str")
    End If
    Return GetResourceFromID(prefix, id)
  End Function

  Private Function GetResourceFromID(ByVal prefix As String, ByVal id As Object) As Object
    ' Every character outside letters, digits, underscore and dot becomes an underscore, so an id
    ' of "my-pic 1" turns into "my_pic_1" before the prefix is added.
    Dim resourceName As String = System.Text.RegularExpressions.Regex.Replace(id.ToString, "[^A-Za-z0-9_.]", "_")
    'object containing the resource
    GetResourceFromID = resourceMan.GetObject(prefix & resourceName, Nothing)
    If Not GetResourceFromID Is Nothing Then
      ' When the lower-case name is found, a result of the wrong type is discarded. Because the
      ' upper-case retry sits in the Else branch, a wrong-typed hit does not lead to a second
      ' lookup and ends in the error below.
      Select Case prefix
        Case "str"
          If Not TypeOf GetResourceFromID Is String Then GetResourceFromID = Nothing
        Case "bmp"
          If Not TypeOf GetResourceFromID Is Image Then GetResourceFromID = Nothing
        Case "ico"
          If Not TypeOf GetResourceFromID Is Image AndAlso Not TypeOf GetResourceFromID Is Icon Then GetResourceFromID = Nothing
        Case "cur"
          If Not TypeOf GetResourceFromID Is Cursor Then GetResourceFromID = Nothing
      End Select

    Else
      ' Only reached when the first lookup found nothing; for example "str101" missing leads to
      ' "STR101". The result of this retry is returned without any type check.
      GetResourceFromID = resourceMan.GetObject(prefix.ToUpper & resourceName, Nothing)
    End If
    ' An empty result from either path is turned into a VB error instead of returning Nothing, so
    ' callers never have to test the return value for Nothing.
    If GetResourceFromID Is Nothing Then
      ' Raised through Err, so it reaches both On Error handlers and Try blocks. The message shows
      ' the sanitized name without its prefix, not the id as the caller passed it.
      Err.Raise(326, , "Resource with identifier '" & resourceName & "' not found")
    End If
  End Function

  ''' <summary>
  ''' Conditional("DEBUG") removes every call to this method, including the evaluation of its
  ''' arguments, from callers compiled without DEBUG defined, so arguments with side effects only
  ''' run in debug builds.
  ''' </summary>
  <Diagnostics.Conditional("DEBUG")> _
  Public Sub DebugPrintLine6(ByVal ParamArray args() As Object)
    ' The ParamArray is passed on as one array, so the library method receives the same arguments
    ' in the same order.
    VB6Methods.DebugPrintLine6(args)
  End Sub

  ''' <summary>
  ''' Shares the same Conditional rule as DebugPrintLine6 above; only the library method it forwards
  ''' to is different.
  ''' </summary>
  <Diagnostics.Conditional("DEBUG")> _
  Public Sub DebugPrint6(ByVal ParamArray args() As Object)
    VB6Methods.DebugPrint6(args)
  End Sub
End Module
