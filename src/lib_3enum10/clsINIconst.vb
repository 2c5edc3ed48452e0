Option Explicit On

Namespace Global.lib_3enum10

    ''' <summary>Logical folder names (sections of 3setup.ini whose Docdirectory key gives the folder) and other section names.</summary>
    Public Class clsINIconst
        Public Shared ReadOnly Property sgINIDIR_DATA As String = "Data"
        Public Shared ReadOnly Property sgINIDIR_DRIVERS As String = "Drivers"
        Public Shared ReadOnly Property sgINIDIR_LOGOS As String = "Logos"
        Public Shared ReadOnly Property sgINIDIR_TEMP As String = "Temp"
        Public Shared ReadOnly Property sgINIDIR_TRIAD As String = "Triad"
        Public Shared ReadOnly Property sgINIDIR_USERDATA_LOGOS As String = "UserDataLogos"
        Public Shared ReadOnly Property sgINIDIR_WINDOWS As String = "Windows"
        ''' <summary>Section holding the colour scheme choice (keys Current, CurrentNewUX).</summary>
        Public Shared ReadOnly Property sgSYSINI_COLORS As String = "Colors"
    End Class

    ''' <summary>Shared constants of the COM layer: message box flags, toolbar modes, colour schemes, control tags, prompts.</summary>
    Public Class clsCOMconst
        Public Shared ReadOnly Property MB_OKCANCEL As Integer = 1
        Public Shared ReadOnly Property MB_YESNO As Integer = 4
        Public Shared ReadOnly Property MB_ICONQUESTION As Integer = &H20
        Public Shared ReadOnly Property MB_DEFBUTTON2 As Integer = &H100
        ''' <summary>Logical screen resolution the layouts were drawn for; equal to the real one means no scaling.</summary>
        Public Shared ReadOnly Property lgCOM_SCALE_DENOMINATOR As Integer = 96
        Public Shared ReadOnly Property lgTOOLBAR_ICONS_ONLY As Integer = 0
        Public Shared ReadOnly Property lgTOOLBAR_TEXT As Integer = 1
        Public Shared ReadOnly Property lgTOOLBAR_KEYS As Integer = 2
        ' Colour schemes: "Name|colour1|colour2|warning|toolbar|hot field||texture1|texture2|toolbar texture"
        ' (OLE colours, &H00BBGGRR; 0 = the caller's fallback; no textures ship).
        Public Shared ReadOnly Property sgCOM_COLORS1_WINDOWS As String = "Windows|-2147483633|-2147483633|255|-2147483633|8454143||||"
        Public Shared ReadOnly Property sgCOM_COLORS2_SILVER_GLOSS As String = "Silver Gloss|15263976|14211288|255|13421772|8454143||||"
        Public Shared ReadOnly Property sgCOM_COLORS2_SMOOTH_SLATE As String = "Smooth Slate|12632256|10526880|255|9474192|8454143||||"
        Public Shared ReadOnly Property sgCOM_COLORS2_BLUE_GLASS As String = "Blue Glass|16247773|15453831|255|14390640|8454143||||"
        Public Shared ReadOnly Property sgCOM_COLORS2_AZURE_PLATEAU As String = "Azure Plateau|16777184|16767449|255|15128749|8454143||||"
        Public Shared ReadOnly Property sgCOM_COLORS2_COFFEE_CREAM As String = "Coffee Cream|14474460|12638681|255|10079436|8454143||||"
        ' Control Tag markers
        Public Shared ReadOnly Property sgCOM_COLOR_TAG_NO_COLOR As String = "NoColor"
        Public Shared ReadOnly Property sgCOM_COLOR_TAG_HOT As String = "Hot"
        Public Shared ReadOnly Property sgCOM_COLOR_TAG_COLD As String = "Cold"
        Public Shared ReadOnly Property sgCOM_COLOR_TAG_TITLE As String = "Title"
        Public Shared ReadOnly Property sgCOM_COLOR_TAG_WARN As String = "Warn"
        Public Shared ReadOnly Property sgCOM_COLOR_TAG_WARNING As String = "Warning"
        Public Shared ReadOnly Property sgCOM_CUSTOM_PROMPT_TAG_NO_RESIZE As String = "NoResize"
        ' Preference keys of the custom prompt texts
        Public Shared ReadOnly Property sgCOM_CUSTOM_PROMPT_INI_STORE As String = "CustomPromptStore"
        Public Shared ReadOnly Property sgCOM_CUSTOM_PROMPT_INI_CLERK As String = "CustomPromptClerk"
        Public Shared ReadOnly Property sgCOM_CUSTOM_PROMPT_INI_CLASS As String = "CustomPromptClass"
        Public Shared ReadOnly Property sgCOM_CUSTOM_PROMPT_INI_FINELINE As String = "CustomPromptFineline"
        Public Shared ReadOnly Property sgCOM_CUSTOM_PROMPT_INI_ITEM_SKU As String = "CustomPromptItemSku"
        ' Texts shown in place of a missing picture
        Public Shared ReadOnly Property sgCOM_IMAGE_NOT_FOUND As String = "Image not found"
        Public Shared ReadOnly Property sgCOM_IMAGE_NO_IMAGE As String = "No image"
        Public Shared ReadOnly Property sgCOM_IMAGE_NETWORK_FILE_NOT_FOUND As String = "Image not found on the network"
        Public Shared ReadOnly Property sgCOM_IMAGE_NO_NETWORK As String = "Network not available"
    End Class

End Namespace
