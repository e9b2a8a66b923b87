''' <summary>
''' Holds the start-up entry point and the run-time globals shared by every form. The path and
''' file globals are filled once in GetGeneralSystemInfo, before any form opens.
''' </summary>
Friend Module TranscendSQL
#Region "Declare Global Variables"
	''''''''''''''''''''''''''''''''''''''''''''''''''''''
	' Application path delimiter sign
	'''''''''''''''''''''''''''''''''
	Public Const gcstrPathSign As String = "\"
	''''''''''''''''''''''''''''''''''''''''''''
	' Define language resource path for storing all language text based on control setups in form only
	'''''''''''''''''''''''''''''''''''
	Public Const gcstrLangCapPath As String = "LANGCAP"
       ''''''''''''''''''''''''''''''''''''''''''''''
       ' Define application registry section name
       ''''''''''''''''''''''''
       Public Const gcstrAppRegistySection As String = "SOFTWARE\TranscendSQLReport"
       ''''''''''''''''''''''''''''''''''''''''''''''
       ' Define default language control text INI file.
       ' e.g. LANG en-US, the language control CAP file shall be LANGCAP/LANG.INI file.
       ' If the INI file is non-existing, then it will use the default language control text INI file - LANGCAP/LANG_XX-XX.INI
       ' XX-XX -> en-US, de-DE, zh-CHS, zh-CHT etc
       ' INI file style and naming convention e.g. for item caption setup
       ' Ctl<Prefix of control item><Control Name (exclude any _ character)>
       ' e.g cboRptSummarizeBy.Items(0) -> CtlcboRptSummarizeBy0
       '      cboRptSummarizeBy.Items(1) -> CtlcboRptSummarizeBy1
       '      mnuFileExit -> CtlmnuFileExit
       '      lblCompanyCode -> CtllblCompanyCode
       ''''''''''''''''''''''''''''''''''''''
       Public Const gcstrLangFileName As String = "LANG.INI"
       ''''''''''''''''''''''''''''''''''''''
       ' Define Menu Control resource path and files
       ''''''''''''''''''''''''
       Public Const gcstrMenuINIPath As String = "MNU"
       Public Const gcstrMenuINIFileName As String = "MENU.INI"
       Public Const gcstrMenuCTLINIFileName As String = "MENUCTL.INI"
       Public Const gcstrMenuMainSect As String = "MAIN"
       ''''''''''''''''''''''''''''''''''''''''''''''
       ' Define Base 43 encode, regular values which are based on our design
       ' For Digit Encryption / Decryption purposes only
       '''''''''''''''''''''''''''''''''''''''''''''
       Public Const gcintBase43Len As Integer = 3
       ' Define Error log fine on application path. All errors caught will be saved to this file timely
       ' in order for future reference
       '''''''''''''''''''''''''''''''''''''''''''''
       Public Const gcstrErrLogFileName As String = "TranscendSQLReport_Error.LOG"
       '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
       ' Define Registry access path, registered user name, serial no and expired date
       '''''''''''''''''''''''''''''''''''''''''''
       Public Const gcstrRegName As String = "Reg_Name"
       Public Const gcstrSerialNo As String = "Serial"
       Public Const gcstrOnlinePurchase As String = "http://www.order-portal.example/Order"
       ''' <summary>
       ''' frmRegister fills these from the registry and overwrites them during its input checks,
       ''' so they hold whatever was last read or typed.
       ''' </summary>
       Public gstrRegName As String = ""
       Public gstrSerialNo As String = ""
       ''''''''''''''''''''''''''''''''''''''''
       ' Product Version release no, Build version
       '''''''''''''''''''''''''''''''''
       Public Const gcstrVersion As String = "1.00"
       Public Const gcstrBuildVersion As String = "1202"
       ''''''''''''''''''''''''''''''''''''''''''''''
       ' Define Product Name nad default language code
       ' Default language code key name - LANG
       ' Default Language Code value => E.g. en-US, zh-CHT, ....
       ' The Language Code value is gotten from system registry. If there is no
       ' default Language code value in system registry, then use pre-defined
       ' default Language Code in INI file. Otherwise, default to en-US
       '''''''''''''''''''''''''''''''''''
       Public Const gcstrProductName As String = "TranscendSQL Report"
       Public Const gcstrLangKey As String = "LANG"
       ''''''''''''''''''''''''''''''''''
       ' Define Application and assembly path name
       ' Releated global variable for storing global application run time values
       '''''''''''''''''''''''''''''''''''
       Public gstrAppPath As String = ""
       Public gstrAppAssemblyName As String = ""
       Public gstrCultureName As String = ""
       Public gstrLangCode As String = ""
       Public gstrLangCapFile As String = ""
       Public gstrMenuFile As String = ""
       Public gstrMenuCTLFile As String = ""
       Public gstrErrLogFile As String = ""
#End Region
	''' <summary>
	''' Windows Forms needs a single-threaded apartment on the UI thread for dialogs, the
	''' clipboard and drag-and-drop.
	''' </summary>
	<System.STAThread()> _
	Public Sub Main()
           Dim blnFlag As Boolean
           ' Get general system information
           '''''''''''''''''''''
           GetGeneralSystemInfo(blnFlag)

           ' If all required system information is obtained successfully, then open
           ' the application main form.
           ' Otherwise, exit the application
           '''''''''''''''''''''''''''''''''''''''''''
           If blnFlag Then
               ' When start-up fails, the main form is never created and Main returns, which ends
               ' the process.
               Application.Run(New frmMain)
           End If

	End Sub
	''' <summary>
	''' blnFlag starts True and turns False only when an exception reaches the Catch block.
	''' </summary>
	Private Sub GetGeneralSystemInfo(ByRef blnFlag As Boolean)
           Dim ex As Exception

           ' Get general system information
           '''''''''''''''''''''''
           blnFlag = True
		Try
               ' Get application path
               '''''''''''''''''''''''''''
               gstrAppAssemblyName = System.Reflection.Assembly.GetExecutingAssembly.Location
               ' Resource and log paths are built from the executable's folder, not the current
               ' directory, so a different working folder still finds them.
               gstrAppPath = System.IO.Path.GetDirectoryName(gstrAppAssemblyName)

               ' Get current application user or system culture
               '''''''''''''''''''''''''''''''''''''''''''''''''
               gstrCultureName = System.Windows.Forms.Application.CurrentCulture.Name.Trim

               ' Get language code from window registry.
               ' If no language code is found there, then
               ' use the current culture, or default language code en-US
               ' when the culture has no name
               '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
               CommonUtil.LangCultureClass.GetLangCulture(Microsoft.Win32.Registry.LocalMachine, gcstrAppRegistySection, gcstrLangKey, gstrLangCode)
               ' Only this fallback passes through DetermineLangCode; a code read from the
               ' registry is used exactly as stored.
               If gstrLangCode = "" Then
                   gstrLangCode = "en-US"
                   If gstrCultureName <> "" Then gstrLangCode = gstrCultureName
                   DetermineLangCode(gstrLangCode)
               End If

               ' Determine and assign language caption INI file in this application
               ' based on current language code
               ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
               gstrLangCapFile = CommonUtil.LangCultureClass.LangCapFileName(gstrAppPath, gcstrLangCapPath, gstrLangCode, gcstrLangFileName)

               ' Define error log file
               '''''''''''''''''''''''''
               gstrErrLogFile = CommonUtil.FileUtilityClass.FilePath(gstrAppPath, gcstrErrLogFileName)

               ' If there are errors previously, then remove them based on the
               ' location path of executable which is gstrAppPath
               ''''''''''''''''''''''''''''''''''''''''''''
               If IO.File.Exists(gstrErrLogFile) Then
                   ' The log is cleared on every start, so it only holds errors from the current
                   ' run.
                   IO.File.Delete(gstrErrLogFile)
               End If

		Catch ex
               ' The text is fixed here rather than loaded, because gstrLangCapFile may not have
               ' been set when the exception occurred.
               MessageBox.Show("Error in getting system required information :  GetGeneralSystemInfo " & vbCrLf _
                              & "Error Description: " & ex.ToString)
			blnFlag = False
		End Try
       End Sub

       ''' <summary>
       ''' Maps a culture code onto a supported language code by its first two letters, e.g.
       ''' "de-AT" becomes "de-DE" and "ja-JP" becomes "en-US". A "zh" code not in the inner lists,
       ''' such as "zh-SG", is left unchanged.
       ''' </summary>
       Public Sub DetermineLangCode(ByRef strLangCode As String)
           Dim e As Exception

           Try
               ' A code shorter than two characters, or Nothing, throws here; the message is
               ' shown and strLangCode keeps its value.
               Select Case strLangCode.Substring(0, 2).ToLower
                   Case "de"
                       strLangCode = "de-DE"
                   Case "fr"
                       strLangCode = "fr-FR"
                   Case "en"
                       strLangCode = "en-US"
                   Case "zh"
                       ' The whole code is compared here, lower-cased and trimmed, e.g. "zh-TW"
                       ' gives "zh-CHT".
                       Select Case strLangCode.ToLower.Trim
                           Case "zh-cn", "zh-chs"
                               strLangCode = "zh-CHS"
                           Case "zh-hk", "zh-mo", "zh-tw", "zh-cht"
                               strLangCode = "zh-CHT"
                       End Select
                   Case Else
                       strLangCode = "en-US"
               End Select
           Catch e
               MessageBox.Show("Error in getting system required information :  GetGeneralSystemInfo " & vbCrLf _
                              & "Error Description: " & e.ToString)
           End Try
       End Sub

End Module
