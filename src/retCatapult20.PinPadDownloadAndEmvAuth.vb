' Routes pin pad serial-port settings and traffic through private properties that choose the
' backing port object by tmPinPad.lIntType. The same code starts file downloads to the pin pad by
' sending the first line of a prepared download file and opening a progress form, and stores and
' displays forms on a type-4 pin pad. It also builds, stores and sends EMV authorization
' responses, and sends input-field prompts built from omPinpadFields. The methods share module
' state (tmPinPad, omFileBinaryReader, the lm/bm/sm download and input-field fields) rather than
' return values. A download leaves the reader open in omFileBinaryReader with the block counter at
' 2 when it returns.
Imports lib_3libbase
Imports lib_3libbase.clsBaseCOM
Imports lib_3libbase.clsFileBinaryReader
Imports lib_3libbase.clsFileReader
Imports lib_3libbase.clsFileWriter
Imports System.ComponentModel
Imports CodeArchitects.VB6Library

Partial Public Class retCatapult20
   Inherits CodeArchitects.VB6Library.VB6UserControl

   ''' <summary>
   ''' Type 1 writes DTREnable to Comm and type 12 to MSComm, both indexed by tmPinPad.lPort; any
   ''' other type is silently ignored. Errors are not rethrown; they are reported through
   ''' frmError.Warning with Err.Number.
   ''' </summary>
   <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
   <Browsable(False)>
   Private WriteOnly Property p_PinPadCommDTREnable() As Boolean
      Set(value As Boolean)
         Try
            ' The log line is written before the port write, so the attempted value is logged even
            ' when the write throws.
            Call p_LogMsg("p_PinPadCommDTREnable", "Setting DTREnable = " & value)
            Select Case tmPinPad.lIntType
               Case Is = 1
                  'Rs232 com object
                  Comm(tmPinPad.lPort).DTREnable = value
               Case Is = 12
                  'VB MSComm 
                  MSComm(tmPinPad.lPort).DTREnable = value
            End Select
         Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_PinPadCommDTREnable", Err.Number, "Oops!")
         End Try
      End Set
   End Property

   ''' <summary>
   ''' Same dispatch as the DTR setter: only types 1 and 12 are touched, and the value goes to
   ''' Handshaking unchanged.
   ''' </summary>
   <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
   <Browsable(False)>
   Private WriteOnly Property p_PinPadCommHandshaking() As Integer
      Set(value As Integer)
         Try
            Call p_LogMsg("p_PinPadCommHandshaking", "Setting Handshaking = " & value)
            Select Case tmPinPad.lIntType
               Case Is = 1
                  'Rs232 com object
                  Comm(tmPinPad.lPort).Handshaking = value
               Case Is = 12
                  'VB MSComm 
                  MSComm(tmPinPad.lPort).Handshaking = value
            End Select
         Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_PinPadCommHandshaking", Err.Number, "Oops!")
         End Try
      End Set
   End Property

   ''' <summary>
   ''' Reads pending text from the port object chosen by type; every other type, including the
   ''' virtual pinpad type 10, yields an empty string.
   ''' </summary>
   <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
   <Browsable(False)>
   Private ReadOnly Property p_PinPadCommInput() As String
      Get
         Try
            Select Case tmPinPad.lIntType
               Case Is = 1
                  'Rs232 com object
                  p_PinPadCommInput = Comm(tmPinPad.lPort).Input
               Case Is = 12
                  'VB MSComm 
                  p_PinPadCommInput = MSComm(tmPinPad.lPort).Input
               Case Else
                  'Not Used
                  p_PinPadCommInput = ""
            End Select
            ' Logged after the read so the log holds the text actually received; if the read
            ' throws, this log line is skipped and the Get returns the String default.
            Call p_LogMsg("p_PinPadCommInput", "CommInput = " & p_PinPadCommInput)
         Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_PinPadCommInput", Err.Number, "Oops!")
         End Try
      End Get
   End Property

   ''' <summary>
   ''' Output is the only setter that also handles type 10, handing the text to
   ''' frmVirtPP.DataToPinpad instead of a port object.
   ''' </summary>
   <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
   <Browsable(False)>
   Private WriteOnly Property p_PinPadCommOutput() As String
      Set(value As String)
         Try
            Call p_LogMsg("p_PinPadCommOutput", "Setting Output = " & value)
            Select Case tmPinPad.lIntType
               Case Is = 1
                  'Rs232 com object
                  Comm(tmPinPad.lPort).Output = value
               Case Is = 12
                  'VB MSComm 
                  MSComm(tmPinPad.lPort).Output = value
               Case Is = 10
                  'Virtual pinpad
                  frmVirtPP.DataToPinpad(value)
            End Select
         Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_PinPadCommOutput", Err.Number, "Oops!")
         End Try
      End Set
   End Property

   ''' <summary>
   ''' The getter reports False for any type other than 1 or 12, so callers see a virtual or other
   ''' pin pad as a closed port.
   ''' </summary>
   Private Property p_PinPadCommPortOpen() As Boolean
      Get
         Try
            Select Case tmPinPad.lIntType
               Case Is = 1
                  'Rs232 com object
                  p_PinPadCommPortOpen = Comm(tmPinPad.lPort).PortOpen
               Case Is = 12
                  'VB MSComm 
                  p_PinPadCommPortOpen = MSComm(tmPinPad.lPort).PortOpen
               Case Else
                  'Not Used
                  p_PinPadCommPortOpen = False
            End Select
         Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_PinPadCommPortOpen", Err.Number, "Oops!")
         End Try
      End Get
      Set(value As Boolean)
         Try
            ' Type 1 writes PortOpen even when the port is already in that state; type 12 checks
            ' the state first.
            Call p_LogMsg("p_PinPadCommPortOpen", "Setting PortOpen = " & value)
            Select Case tmPinPad.lIntType
               Case Is = 1
                  'Rs232 com object
                  Comm(tmPinPad.lPort).PortOpen = value
               Case Is = 12
                  'VB MSComm 
                  If MSComm(tmPinPad.lPort).PortOpen <> value Then
                     ' The sleep and DoEvents calls around the toggle let queued events run before
                     ' and after the port changes state, which makes each real open or close take
                     ' at least the COMsleep(1000) pause.
                     VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMsleep(1000)
                     VB6Methods.DoEvents6()
                     MSComm(tmPinPad.lPort).PortOpen = value
                     VB6Methods.DoEvents6()
                     VB6Methods.DoEvents6()
                  End If
            End Select
         Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_PinPadCommPortOpen", Err.Number, "Oops!")
         End Try
      End Set
   End Property

   ''' <summary>
   ''' Only types 1 and 12 receive RTSEnable; other types ignore the value.
   ''' </summary>
   <Browsable(False)>
   <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
   Private WriteOnly Property p_PinPadCommRTSEnable() As Boolean
      Set(value As Boolean)
         Try
            Call p_LogMsg("p_PinPadCommRTSEnable", "Setting RTSEnable = " & value)
            Select Case tmPinPad.lIntType
               Case Is = 1
                  'Rs232 com object
                  Comm(tmPinPad.lPort).RTSEnable = value
               Case Is = 12
                  'VB MSComm 
                  MSComm(tmPinPad.lPort).RTSEnable = value
            End Select
         Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_PinPadCommRTSEnable", Err.Number, "Oops!")
         End Try
      End Set
   End Property

   ''' <summary>
   ''' The settings string is passed to the port object as is, with no parsing or checking here.
   ''' </summary>
   <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
   <Browsable(False)>
   Private WriteOnly Property p_PinPadCommSettings() As String
      Set(value As String)
         Try
            Call p_LogMsg("p_PinPadCommSettings", "Setting Settings = " & value)
            Select Case tmPinPad.lIntType
               Case Is = 1
                  'Rs232 com object
                  Comm(tmPinPad.lPort).Settings = value
               Case Is = 12
                  'VB MSComm 
                  MSComm(tmPinPad.lPort).Settings = value
            End Select
         Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_PinPadCommSettings", Err.Number, "Oops!")
         End Try
      End Set
   End Property

   ''' <summary>
   ''' Only types 1 and 12 receive SThreshold; other types ignore it.
   ''' </summary>
   <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
   <Browsable(False)>
   Private WriteOnly Property p_PinPadCommSThreshold() As Integer
      Set(value As Integer)
         Try
            Call p_LogMsg("p_PinPadCommSThreshold", "setting SThreshold = " & value)
            Select Case tmPinPad.lIntType
               Case Is = 1
                  'Rs232 com object
                  Comm(tmPinPad.lPort).SThreshold = value
               Case Is = 12
                  'VB MSComm 
                  MSComm(tmPinPad.lPort).SThreshold = value
            End Select
         Catch ex As Exception
            Call frmError.Warning("retCatapult20.p_PinPadCommSThreshold", Err.Number, "Oops!")
         End Try
      End Set
   End Property

   '= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = 
   'PinPadDownloadFiles
   'This will take all of the files not flashed files
   'that are listed in the inia file and create
   'a message with ep files.
   'Then it send the message to the pinpad
   'to initiate downloading files
   '= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = 
   Public Sub p_PinPadDownloadFiles()
      Dim sLine As String = ""

      Try
         ' Unlike the New variants, this entry does not check bmPacPinPad or the file system level
         ' and does not build the download file; smPinpadDownloadFile must already exist.
         bmPinpadDownloadInPtogress = True

         ' A new reader replaces whatever omFileBinaryReader held, and it is left open when the
         ' method returns.
         omFileBinaryReader = New clsFileBinaryReader
         Call omFileBinaryReader.FileOpen(smPinpadDownloadFile)

         ' Only the first line is read and sent here; the sample lines below show the kind of
         ' entries the download file holds.
         sLine = omFileBinaryReader.sFileLineInput()
         '21.04003030
         'ADMIN01.EP3003030
         'COUNTLST.EP2
         'RCPTLOGo.???
         'INPUT.       087           01 1 1
         'EPPRTCHG.EPP

         Call p_IbmEftSend(sLine)

         'Setting Status
         lmPinpadDownloadBLockCurr = 1

         ' The progress form is given lmPinpadDownloadBLockCnt as the total; the counter is set to
         ' 1 before showing and raised to 2 after, so StatusUpdate receives 2.
         Call frmPinPadDownload.MeShow("Downloading file.", True, lmPinpadDownloadBLockCnt)

         lmPinpadDownloadBLockCurr = lmPinpadDownloadBLockCurr + 1
         frmPinPadDownload.StatusUpdate(lmPinpadDownloadBLockCurr, Me)

      Catch ex As Exception
         Call frmError.Warning("retCatapult20.p_PinPadDownloadFiles", Err.Number, "Oops!")
      End Try
   End Sub

   ''' <summary>
   ''' Same send-first-line flow, but it first requires bmPacPinPad and a file system level of at
   ''' least 4, builds the download file from sInFiles and sFileNames with the PGZ check passed as
   ''' False, and records the reboot and signed-file options.
   ''' </summary>
   Public Sub PinPadDownloadFilesNew(ByRef sInFiles() As String, ByRef sFileNames() As String, ByRef bSignedFIles As Boolean, ByRef bWaitForReboot As Boolean)
      Dim sLine As String = ""

      Try
         ' A level below 4 or a non-PAC pin pad exits silently, with no flag set and no message
         ' shown.
         If bmPacPinPad = False Then Exit Sub

         If lmIbmEftFileSystemLevel < 4 Then Exit Sub

         ' If building the download file fails, nothing is sent and the in-progress flag stays
         ' unchanged.
         If Not p_bPinpadCreateDownloadFile(sInFiles, sFileNames, bSignedFIles, False) Then
            Exit Sub
         End If

         'Setting Status
         bmPinpadDownloadInPtogress = True

         ' The reboot-wait state restarts at 0 for each new download, and the caller's options are
         ' copied into fields before the first line is sent.
         lmPinpadWaitForRebootState = 0
         bmPinPadDownloadWaitForReboot = bWaitForReboot
         bmPinpadDownloadSignedFile = bSignedFIles

         omFileBinaryReader = New clsFileBinaryReader
         Call omFileBinaryReader.FileOpen(smPinpadDownloadFile)

         sLine = omFileBinaryReader.sFileLineInput()
         '21.04003030
         'ADMIN01.EP3003030
         'COUNTLST.EP2
         'RCPTLOGo.???
         'INPUT.       087           01 1 1
         'EPPRTCHG.EPP

         Call p_IbmEftSend(sLine)

         'Setting Status
         lmPinpadDownloadBLockCurr = 1

         Call frmPinPadDownload.MeShow("Downloading file.", True, lmPinpadDownloadBLockCnt)

         lmPinpadDownloadBLockCurr = lmPinpadDownloadBLockCurr + 1
         frmPinPadDownload.StatusUpdate(lmPinpadDownloadBLockCurr, Me)

      Catch ex As Exception
         Call frmError.Warning("retCatapult20.PinPadDownloadFilesNew", Err.Number, "Oops!")
      End Try
   End Sub

   ''' <summary>
   ''' Identical to PinPadDownloadFilesNew except that the caller's bPgzCheck is passed to
   ''' p_bPinpadCreateDownloadFile instead of False.
   ''' </summary>
   Public Sub PinPadDownloadFilesNew2(ByRef sInFiles() As String, ByRef sFileNames() As String, ByRef bSignedFIles As Boolean, ByRef bWaitForReboot As Boolean, ByRef bPgzCheck As Boolean)
      Dim sLine As String = ""

      Try
         If bmPacPinPad = False Then Exit Sub

         If lmIbmEftFileSystemLevel < 4 Then Exit Sub

         If Not p_bPinpadCreateDownloadFile(sInFiles, sFileNames, bSignedFIles, bPgzCheck) Then
            Exit Sub
         End If

         'Setting Status
         bmPinpadDownloadInPtogress = True

         ' As in the other variants, these fields are set only after the download file was built
         ' successfully.
         lmPinpadWaitForRebootState = 0
         bmPinPadDownloadWaitForReboot = bWaitForReboot
         bmPinpadDownloadSignedFile = bSignedFIles

         omFileBinaryReader = New clsFileBinaryReader
         Call omFileBinaryReader.FileOpen(smPinpadDownloadFile)

         sLine = omFileBinaryReader.sFileLineInput()
         '21.04003030
         'ADMIN01.EP3003030
         'COUNTLST.EP2
         'RCPTLOGO.EP4003030
         'INPUT.       087           01 1 1
         'EPPRTCHG.EPP

         Call p_IbmEftSend(sLine)

         'Setting Status
         lmPinpadDownloadBLockCurr = 1

         Call frmPinPadDownload.MeShow("Downloading file.", True, lmPinpadDownloadBLockCnt)

         lmPinpadDownloadBLockCurr = lmPinpadDownloadBLockCurr + 1
         frmPinPadDownload.StatusUpdate(lmPinpadDownloadBLockCurr, Me)

      Catch ex As Exception
         Call frmError.Warning("retCatapult20.PinPadDownloadFilesNew2", Err.Number, "Oops!")
      End Try
   End Sub

   ''' <summary>
   ''' Identical to PinPadDownloadFilesNew2 but also stores the caller's reboot wait duration.
   ''' </summary>
   Public Sub PinPadDownloadFilesNew3(ByRef sInFiles() As String, ByRef sFileNames() As String, ByRef bSignedFIles As Boolean, ByRef bWaitForReboot As Boolean, ByRef bPgzCheck As Boolean, ByRef lWaitForRebootDuration As Integer)
      Dim sLine As String = ""

      Try
         If bmPacPinPad = False Then Exit Sub

         If lmIbmEftFileSystemLevel < 4 Then Exit Sub

         If Not p_bPinpadCreateDownloadFile(sInFiles, sFileNames, bSignedFIles, bPgzCheck) Then
            Exit Sub
         End If

         'Setting Status
         bmPinpadDownloadInPtogress = True

         lmPinpadWaitForRebootState = 0
         bmPinPadDownloadWaitForReboot = bWaitForReboot
         bmPinpadDownloadSignedFile = bSignedFIles
         ' Only this variant writes lmPinpadWaitForRebootDuration; the other entries leave its
         ' earlier value in place.
         lmPinpadWaitForRebootDuration = lWaitForRebootDuration

         omFileBinaryReader = New clsFileBinaryReader
         Call omFileBinaryReader.FileOpen(smPinpadDownloadFile)

         sLine = omFileBinaryReader.sFileLineInput()
         '21.04003030
         'ADMIN01.EP3003030
         'COUNTLST.EP2
         'RCPTLOGO.EP4003030
         'INPUT.       087           01 1 1
         'EPPRTCHG.EPP

         Call p_IbmEftSend(sLine)

         'Setting Status
         lmPinpadDownloadBLockCurr = 1

         Call frmPinPadDownload.MeShow("Downloading file.", True, lmPinpadDownloadBLockCnt)

         lmPinpadDownloadBLockCurr = lmPinpadDownloadBLockCurr + 1
         frmPinPadDownload.StatusUpdate(lmPinpadDownloadBLockCurr, Me)

      Catch ex As Exception
         Call frmError.Warning("retCatapult20.PinPadDownloadFilesNew3", Err.Number, "Oops!")
      End Try
   End Sub

   '= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = 
   'PinPadDownloadForm
   'This will take the form name from the
   'smFormNames array and download it to the
   'pinpad based on it's index in the array
   '= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = 
   Public Sub PinPadDownloadForm(ByRef lFormIdx As Integer)
      Try
         ' Forms are handled only for the type-4 pin pad; every other type returns at once.
         If tmPinPad.lIntType <> 4 Then Exit Sub

         ' An index above the array bound returns without logging.
         If lFormIdx > UBound(smOposPinPadFormNames) Then Exit Sub

         ' Empty name slots are skipped, so a blank entry stores and displays nothing.
         If Len(smOposPinPadFormNames(lFormIdx)) > 0 Then
            'store forms on pinpad
            If IVICMForm.StoreFormOnDevice(lFormIdx, smOposPinPadFormNames(lFormIdx)) <> 0 Then
               ' A non-zero result from StoreFormOnDevice counts as failure: it is logged and the
               ' form is not displayed.
               Call modShareCOM.COMlogApp("Couldn't store form on PinPad: " & smOposPinPadFormNames(lFormIdx))
            Else
               'display them all
               Call IVICMForm.DisplayFormOnDevice(lFormIdx, smOposPinPadFormNames(lFormIdx))
            End If
         End If
      Catch ex As Exception
         Call frmError.Warning("retCatapult20.PinPadDownloadForm", Err.Number, "Oops!")
      End Try
   End Sub

   '= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = 
   'PinPadDownloadForms
   'This will take all of the forms name from the
   'smFormNames array and download it to the
   'pinpad
   '= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = 
   Public Sub PinPadDownloadForms()
      Try
         'grab each form and store them(pinpad form file 1 is base and is already downloaded!! So, dont redownload it again!
         If tmPinPad.lIntType <> 4 Then Exit Sub

         ' The loop starts at 1, so index 0 of smOposPinPadFormNames is never stored by this
         ' method.
         For iCnt As Integer = 1 To UBound(smOposPinPadFormNames)
            ' Each non-empty name is pumped with COMdoEvents, stored, then displayed; blank slots
            ' are skipped.
            If Len(smOposPinPadFormNames(iCnt)) > 0 Then

               'store forms on pinpad

               'DoEvents this bad boy
               VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.COMdoEvents(1)
               'store form
               If IVICMForm.StoreFormOnDevice(iCnt, smOposPinPadFormNames(iCnt)) <> 0 Then
                  ' A failed store is logged and the loop goes on with the next form rather than
                  ' stopping.
                  Call modShareCOM.COMlogApp("Couldn't store form on PinPad: " & smOposPinPadFormNames(iCnt))
               Else
                  'display them all
                  Call IVICMForm.DisplayFormOnDevice(iCnt, smOposPinPadFormNames(iCnt))
               End If
            End If
         Next

      Catch ex As Exception
         Call frmError.Warning("retCatapult20.PinPadDownloadForms", Err.Number, "Oops!")
      End Try
   End Sub

   '= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = 
   'PinPadEmvAuthResponse
   '= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = 
   Public Sub PinPadEmvAuthResponse(sMessage As String)
      ' Returns silently when there is no pin pad app or the pin pad is type 4; with no EMV
      ' support nothing happens either.
      If bmPinPadApp = False Then Exit Sub
      If tmPinPad.lIntType = 4 Then Exit Sub

      If tmPinPad.bEmvSupport Then
         ' bDataLess decides whether a response is sent at all; when it is True the method sends
         ' nothing and omEmvStr is left unchanged.
         Dim bDataLess = False

         'Determine if we have a card in the pinpad
         If (bmEmvCardInReader = False) And (bmEmvContactlessAuth = False) Then
            ' Dataless when neither a contact card nor a contactless authorization is present, or
            ' when host processing is active and smIbmEftEmvMessage contains "33.05".
            bDataLess = True
         ElseIf bmIbmEFTEmvAuthRequestHostProcessing And (InStr(smIbmEftEmvMessage, "33.05") > 0) Then
            '50.1010 - Treat it like card is not in pinpad
            bDataLess = True
         End If

         'work with emv tags
         If bDataLess = False Then
            ' sMessage is passed ByVal, so rebuilding it here does not change the caller's string;
            ' the rebuilt text is both stored in omEmvStr and sent.
            sMessage = p_sBuildEmvAuthResponse(sMessage)
            Call omEmvStr.SetEmvString(sMessage)

            'Send message
            Call p_IbmEftSend(sMessage)
         End If
      End If
   End Sub

   '= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = 
   'PinPadEmvAuthValues
   '= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = 
   Public Sub PinPadEmvAuthValues(sMessage As String)
      ' Same guards as PinPadEmvAuthResponse, but there is no dataless check and nothing is sent.
      If bmPinPadApp = False Then Exit Sub
      If tmPinPad.lIntType = 4 Then Exit Sub

      If tmPinPad.bEmvSupport Then
         'work with emv tags
         sMessage = p_sBuildEmvAuthResponse(sMessage)
         ' Only the rebuilt string is stored in omEmvStr; no message goes to the pin pad.
         Call omEmvStr.SetEmvString(sMessage)
      End If
   End Sub

   '= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = 
   'PinPadEmvFallBack
   '= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = 
   Public Sub PinPadEmvFallBack()
      ' Only sets bmEmvFallback; nothing is sent to the device here.
      If bmPinPadApp = False Then Exit Sub
      If tmPinPad.lIntType = 4 Then Exit Sub

      bmEmvFallback = True
   End Sub

   '= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = 
   'PinPadFetchSignature
   '= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = 
   Public Sub PinPadFetchSignature(ByRef pic As System.Drawing.Image)
      ' Same guards as the EMV methods; the method itself only sends the fixed request string and
      ' returns.
      If bmPinPadApp = False Then Exit Sub
      If tmPinPad.lIntType = 4 Then Exit Sub

      p_IbmEftSend("29.10000712")
   End Sub

   '= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = 
   'PinPadInputField
   'Display a specified Input Field and collect user input 
   '= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = 
   Public Sub PinPadInputField(ByVal lFieldId As Integer)
      ' iCnt is declared outside the loop so its final value tells whether a field matched: Exit
      ' For leaves it at the match, a full pass leaves it at UBound + 1.
      Dim iCnt As Integer
      Dim sFormat As String = ""
      Dim sMessage As String = ""
      Dim sFileName As String = ""

      Try
         ' With no fields defined the method returns without setting the received flag, unlike the
         ' no-match case at the end.
         If p_lPinpadFieldsCnt() < 1 Then Exit Sub

         For iCnt = 1 To UBound(omPinpadFields)
            With omPinpadFields(iCnt)
               ' The first field whose lFieldNum equals lFieldId is used; later duplicates are
               ' never reached.
               If lFieldId = .lFieldNum Then
                  ' Numeric fields use prefix "21." with the input file and "AN" fields use "27."
                  ' with the alpha file; below level 4 the extension is .icg, otherwise .K3Z, so
                  ' an AN field at level 4 gives "27." and "alpha.K3Z".
                  sMessage = "21."
                  If lmIbmEftFileSystemLevel < 4 Then
                     sFileName = "input.icg"
                  Else
                     sFileName = "input.K3Z"
                  End If

                  If .sFieldType = "AN" Then
                     sMessage = "27."
                     If lmIbmEftFileSystemLevel < 4 Then
                        sFileName = "alpha.icg"
                     Else
                        sFileName = "alpha.K3Z"
                     End If
                  End If

                  If lmIbmEftFileSystemLevel < 4 Then
                     If bmIbmEftInputFieldPending Then
                        'Abort
                        Call p_IbmEftSend("15.6")
                     End If
                     ' Layout is prefix, mask char, two-digit min and max length, prompt text,
                     ' Chr(28), format text, Chr(28), file name; min 1 and max 12 give "0112".
                     Call p_IbmEftSend(sMessage & .sMaskChar & Format(.lMinLen, "00") & Format(.lMaxLen, "00") & .sPrompt & Chr(28) & .sFormat & Chr(28) & sFileName)
                     ' Below level 4 prompts are sent as text, so no prompt ID is remembered.
                     lmIbmEftInputFieldPendingPromptID = 0
                  Else
                     ' When the pending prompt is 317 and this field's prompt ID is also 317, no
                     ' new message is sent; only lmIbmEftInputFieldTimer is reset to 0.
                     If (lmIbmEftInputFieldPendingPromptID = 317) And (lmIbmEftInputFieldPendingPromptID = .lPromptID) Then
                        lmIbmEftInputFieldTimer = 0
                     Else
                        ' A still-pending input field is aborted before a new prompt is sent, so
                        ' at most one prompt is outstanding.
                        If bmIbmEftInputFieldPending Then
                           'Abort
                           Call p_IbmEftSend("15.6")
                        End If

                        ' A format ID of 0 or less sends an empty format between the two
                        ' separators.
                        If .lFormatID > 0 Then
                           sFormat = VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromLng(.lFormatID)
                        Else
                           sFormat = ""
                        End If

                        ' At level 4 and above, prompt and format go out as IDs converted by
                        ' sCOMcstrFromLng rather than as the field's text.
                        Call p_IbmEftSend(sMessage & .sMaskChar & Format(.lMinLen, "00") & Format(.lMaxLen, "00") & VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromLng(.lPromptID) & Chr(28) & sFormat & Chr(28) & sFileName)
                        ' The remembered prompt ID is what the 317 check above compares against on
                        ' the next call.
                        lmIbmEftInputFieldPendingPromptID = CInt(VisualBasic6_Support.lib_3libbase_clsBaseCOM_DefInstance.sCOMcstrFromLng(.lPromptID))
                     End If
                  End If

                  ' Every sent or kept prompt resets the timeout tick, clears the amount-due
                  ' message and marks an input field pending.
                  lmIbmEftInputtFieldTimoutTick = 0
                  smIbmEftAmountDueMessage = ""
                  bmIbmEftInputFieldPending = True

                  Exit For
               End If
            End With
         Next

         ' No matching field: the result is posted at once as status -1 with an empty value, and
         ' the poll timer is started with interval 1.
         If iCnt > UBound(omPinpadFields) Then
            'No entry field exist
            lmIbmEftInputFieldStatus = -1
            smIbmEftInputFieldValue = ""
            bmIbmEftInputFieldReceived = True

            tmrIbmEftPoll.Interval = 1
            tmrIbmEftPoll.Enabled = True
         End If
      Catch ex As Exception
         Call frmError.Warning("retCatapult20.PinPadInputField", Err.Number, "Oops!")
      End Try
   End Sub

End Class
