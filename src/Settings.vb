' Keeps program settings in a text file of Name=Value lines at SettingsLocation &
' SettingsFileName. Two separate paths use that file: SettingsLoad, SettingsSetParameter,
' SettingsGetParameter and SettingsSave keep pairs in the in-memory SettingsData array, while
' Settings_load and Settings_save move values straight between the file and controls on the
' MimeTia_Downloader form. Both save functions rewrite the whole file, so whichever runs last
' decides its content. When reading, a line is kept only if splitting it on "=" gives exactly two
' parts.
Imports System.IO
Module Settings

    '
    'Settings file structure 
    'Example:
    'Name_of_the_variable=Content 
    'Name_of_the_variable2=Content2
    ' 

    Public Structure Settings_t
        Dim Name As String
        Dim Value As String
    End Structure
    'This sructure contains settings file 
    Public SettingsData(0) As Settings_t         'Here are stored all setting parameters 
    ''' <summary>
    ''' ".\" resolves against the process's current directory, which need not be the executable's
    ''' folder.
    ''' </summary>
    Public SettingsLocation As String = ".\"
    Public SettingsFileName As String = "SW_Downloader.ini"
    Public settings_loading As Boolean = True   'true during loading settings 


    '#######################################################################################
    ' Abstract    : Loads all parameters from settings file
    '#######################################################################################
    Function SettingsLoad() As Boolean

        If File.Exists(SettingsLocation & SettingsFileName) = True Then
            'open and read 
            Dim objReader As New System.IO.StreamReader(SettingsLocation & SettingsFileName)   ' open file for reading 
            Dim TmpArray() As String  'array used to store splited config values 
            Do While objReader.Peek() <> -1
                ' Example: "PORT=COM3" splits into two parts and is stored; "A=b=c" gives three
                ' parts and "junk" gives one, so both are dropped.
                TmpArray = Split(objReader.ReadLine, "=")
                If TmpArray.Length = 2 Then
                    ' Going through SettingsSetParameter means a name repeated in the file updates
                    ' the earlier entry, so the last occurrence wins.
                    SettingsSetParameter(TmpArray(0), TmpArray(1))
                End If
            Loop
            objReader.Close()
        Else
            MsgBox("Settings file not found!")
        End If

    End Function


    '#######################################################################################
    ' Abstract    : Saves all parameters to settings file
    '#######################################################################################
    Function SettingsSave() As Boolean

        Try
            ' False overwrites the file instead of appending.
            Dim objWriter As New System.IO.StreamWriter(SettingsLocation & SettingsFileName, False)
            For Each Setting As Settings_t In SettingsData
                ' In VB a string compared with Nothing is treated as empty, so both tests mean the
                ' same thing: only entries with a name are written.
                If (Setting.Name <> Nothing) Or (Setting.Name <> "") Then
                    objWriter.Write(Setting.Name & "=" & Setting.Value & vbNewLine)
                End If
            Next
            objWriter.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function


    '#######################################################################################
    ' Abstract    : Creates and updates settings parameter
    '#######################################################################################
    Function SettingsSetParameter(ByVal Name As String, ByVal Value As String) As Boolean
        Dim ParamExist As Boolean = False    'is value alread in array  
        Dim SettingsIndex As Integer = 0     'array index of specific value

        ' Matching ignores case. SettingsIndex counts the elements passed, so on Exit For it holds
        ' the index of the match. Name must not be Nothing, because Name.ToUpper is called on it.
        For Each Setting As Settings_t In SettingsData
            If (Setting.Name <> Nothing) AndAlso (Setting.Name.ToUpper = Name.ToUpper) Then
                ParamExist = True
                Exit For
            End If
            SettingsIndex += 1
        Next

        If ParamExist = True Then   'update this parameter 
            SettingsData(SettingsIndex).Value = Value
        Else    'add this parameter in settings file 
            ' Grows the array by one. Example: Length 1 (index 0 only) becomes ReDim (1), which
            ' gives indices 0 and 1, and the new entry goes into index Length - 1 = 1.
            ReDim Preserve SettingsData(SettingsData.Length)
            ' Names are stored upper-cased, so "Port" and "PORT" share one entry.
            SettingsData(SettingsData.Length - 1).Name = Name.ToUpper
            SettingsData(SettingsData.Length - 1).Value = Value
        End If

    End Function


    '#######################################################################################
    ' Abstract    : Reads settings parameter
    ' Outputs     : True - if parameter found
    '               False - parameter not found
    '#######################################################################################
    Function SettingsGetParameter(ByVal Name As String, ByRef Value As String) As Boolean

        For Each Setting As Settings_t In SettingsData
            ' This comparison is case-sensitive and stored names are upper-case, so "PORT" is
            ' found, while "Port" returns False with Value set to "".
            If Setting.Name = Name Then
                Value = Setting.Value
                Return True
            End If
        Next

        Value = ""
        Return False

    End Function


    '#######################################################################################
    ' Abstract    : Loads settings file into the main form
    '#######################################################################################
    Function Settings_load() As Byte

        If File.Exists(SettingsLocation & SettingsFileName) = True Then
            'open and read 
            Dim objReader As New System.IO.StreamReader(SettingsLocation & SettingsFileName)   ' open file for reading 
            Dim TmpArray() As String  'array used to store splited config values 
            Do While objReader.Peek() <> -1
                TmpArray = Split(objReader.ReadLine, "=")
                If TmpArray.Length = 2 Then

                    ' Keys are matched case-insensitively, and unknown keys are ignored.
                    Select Case TmpArray(0).ToUpper
                        Case "PROJECT"
                            ' A saved value is applied only if the list holds that exact item;
                            ' otherwise the current selection is kept.
                            If MimeTia_Downloader.CB_ProjectList.FindStringExact(TmpArray(1)) <> -1 Then
                                MimeTia_Downloader.CB_ProjectList.SelectedItem = TmpArray(1)
                            End If
                        Case "PORT"
                            If MimeTia_Downloader.Port_List.FindStringExact(TmpArray(1)) <> -1 Then
                                MimeTia_Downloader.Port_List.SelectedItem = TmpArray(1)
                            End If
                        Case "IP"
                            MimeTia_Downloader.IP_Address.Text = TmpArray(1)

                        Case "IP_PORT"
                            MimeTia_Downloader.IP_Port.Text = TmpArray(1)
                        Case "DSP_NR"
                            If MimeTia_Downloader.DSP_nr.FindStringExact(TmpArray(1)) <> -1 Then
                                MimeTia_Downloader.DSP_nr.SelectedItem = TmpArray(1)
                            End If
                        Case "SW"
                            MimeTia_Downloader.SW_file.Text = TmpArray(1)
                    End Select
                End If
            Loop
            objReader.Close()
        Else
            MsgBox("Settings file not found!")
        End If

    End Function


    '#######################################################################################
    ' Abstract    : Saves the main form values to settings file
    '#######################################################################################
    Function Settings_save() As Byte

        Try
            ' Writes to the same file as SettingsSave and replaces whatever that function wrote.
            Dim objWriter As New System.IO.StreamWriter(SettingsLocation & SettingsFileName, False)
            objWriter.Write("PROJECT=" & MimeTia_Downloader.CB_ProjectList.SelectedItem & vbNewLine)
            objWriter.Write("PORT=" & MimeTia_Downloader.Port_List.SelectedItem & vbNewLine)
            objWriter.Write("IP=" & MimeTia_Downloader.IP_Address.Text & vbNewLine)
            objWriter.Write("IP_PORT=" & MimeTia_Downloader.IP_Port.Text & vbNewLine)
            objWriter.Write("DSP_NR=" & MimeTia_Downloader.DSP_nr.SelectedItem & vbNewLine)
            ' The last line has no trailing newline; ReadLine still returns it when the file is
            ' loaded.
            objWriter.Write("SW=" & MimeTia_Downloader.SW_file.Text)
            objWriter.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function

End Module
