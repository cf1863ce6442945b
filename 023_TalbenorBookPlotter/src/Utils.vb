Imports System.Text.RegularExpressions
Imports IWshRuntimeLibrary


Module Utils

 ' Description/purpose: Looks for a shortcut in the Custom folder (or one of its subfolders) whose target file is dllToLookFor.
 '
 ' Arguments: dllToLookFor is the file name of the target to look for.
 '
 ' Returns: the folder of the shortcut's target or '' if no shortcut is found.
 ' Does not assume one or more shortcut has been found and returns the 'first'.
 Public Function GetShortcutTargetFolder(ByVal dllToLookFor As String) As String

   ' This stays empty unless a matching shortcut is found, so no match and any error both return
   ' "".
   Dim sbFoundDirectory As New System.Text.StringBuilder
   Dim strCustomDirectory As String = System.Windows.Forms.Application.StartupPath & "\Custom"

   Try
      If Not System.IO.Directory.Exists(strCustomDirectory) Then Exit Try

      ' use a List to store the shortcuts, although we should only ever expect to find a single one...
      Dim slLnkFiles As New List(Of String)
      Dim diCustomDirectory As New System.IO.DirectoryInfo(strCustomDirectory)

      ' look first for shortcuts in the Custom folder itself...
      Dim filesFound As System.IO.FileInfo() = diCustomDirectory.GetFiles("*.lnk")
      For Each fiLnk As System.IO.FileInfo In filesFound
            slLnkFiles.Add(strCustomDirectory & "\" & fiLnk.Name)
      Next

      ' The first shortcut in enumeration order whose target name matches, ignoring case, wins and
      ' later ones are not read.
      For Each strLnkPathAndName As String In slLnkFiles
            Dim cLnk As IWshRuntimeLibrary.IWshShortcut = _
                CType(New IWshRuntimeLibrary.WshShell().CreateShortcut(strLnkPathAndName), IWshRuntimeLibrary.IWshShortcut)
            ' A target without an extension gives "" here and never matches.
            Dim strTargetName As String = GetFileNameFromFullPath(cLnk.TargetPath)
            If UCase(strTargetName) = UCase(dllToLookFor) Then
               sbFoundDirectory.Append(GetFolderFromFileName(cLnk.TargetPath))
               GoTo TidyUp
            End If
      Next

      ' look for the shortcut in the Custom folder's subdirectories if not found earlier...
      Dim subDirectories() As System.IO.DirectoryInfo = diCustomDirectory.GetDirectories()
      For Each diAProduct As System.IO.DirectoryInfo In subDirectories
            Dim strAProductPath As String = strCustomDirectory & "\" & diAProduct.Name
            Dim diAProductDirectory As New System.IO.DirectoryInfo(strAProductPath)

            slLnkFiles.Clear()
            filesFound = diAProductDirectory.GetFiles("*.lnk")
            For Each fiLnk As IO.FileInfo In filesFound
               slLnkFiles.Add(strAProductPath & "\" & fiLnk.Name)
            Next

            For Each strLnkPathAndName As String In slLnkFiles
               Dim cLnk As IWshRuntimeLibrary.IWshShortcut = _
                  CType(New IWshRuntimeLibrary.WshShell().CreateShortcut(strLnkPathAndName), IWshRuntimeLibrary.IWshShortcut)
               Dim strTargetName As String = GetFileNameFromFullPath(cLnk.TargetPath)
               If UCase(strTargetName) = UCase(dllToLookFor) Then
                     sbFoundDirectory.Append(GetFolderFromFileName(cLnk.TargetPath))
                     GoTo TidyUp
               End If
            Next
      Next

   Catch ex As Exception
      ' An unreadable folder or shortcut ends the whole search.
      System.Diagnostics.Debug.Print(ex.Message)
   End Try

TidyUp:

   Return sbFoundDirectory.ToString

 End Function


 ' Returns 'filename.ext' from a path such as 'Drive:\Folder\Folder\filename.ext',
 ' or '' if the name contains no folder.
 Public Function GetFileNameFromFullPath(ByVal Filename As String) As String

   Dim rString As String = ""

   ' The greedy ".*" runs to the last backslash, so "C:\A\b.dll" gives "b.dll", while "C:\A\b" has
   ' no extension and gives "".
   Dim m1 As Match = Regex.Match(Filename, "^.*\\(?<Name>.*\.\w+)$", RegexOptions.IgnoreCase)

   rString = m1.Groups("Name").ToString

   Return rString

 End Function

 ' Returns the folder 'Drive:\Folder\Folder' from a path such as 'Drive:\Folder\Folder\filename.ext',
 ' or '' if the name contains no folder.
 Public Function GetFolderFromFileName(ByVal Filename As String) As String

   Dim rString As String = ""

  ' The greedy Path group stops at the last backslash, so "C:\A\B\c.dll" gives "C:\A\B". A name
  ' with no extension gives "".
  Dim m1 As Match = Regex.Match(Filename, "^(?<Path>.*)\\.*\.\w+$", _
                                RegexOptions.IgnoreCase)

  rString = m1.Groups("Path").ToString

   Return rString

 End Function

 ''' <summary>
 ''' The comparison is case-sensitive, unlike IsInStringList. Each item must be a String, which
 ''' populateComboBox keeps true by storing integers through CStr.
 ''' </summary>
 Public Function ValueInComboBox(ByVal cb As System.Windows.Forms.ComboBox, ByVal value As String) As Boolean
   For Each s As String In cb.Items
      If s = value Then
         Return True
      End If
   Next

   Return False
 End Function


 Public Function IsSimpleProperty(ByVal formula As String) As Boolean
   Dim bRet As Boolean = False

   ' This needs one or more word characters and then exactly one of & # $ @, so "Name$" matches
   ' while "Name" and "A+B$" do not.
   Dim myRegex As New Regex("^\w+[\&\#\$\@]$")

   bRet = myRegex.IsMatch(formula)

   Return bRet
 End Function


 ' Does the list SL contain LookFor (case insensitive).
 Public Function IsInStringList(ByVal sl As List(Of String), ByVal LookFor As String) As Boolean

   ' sl must not be Nothing.
   If sl.Count = 0 Then Return False

   Dim strFind As String = UCase(LookFor)
   For Each s As String In sl
      If strFind = UCase(s) Then Return True
   Next

   Return False

 End Function


 ' Removes all control characters (Chr(0) to Chr(31)) from strInput.
 Public Function RemoveHexChars(ByVal strInput As String) As String
   ' Nothing equals "" in VB, so it also returns "". The range includes tab, CR and LF.
   If strInput = "" Then Return "" Else Return Regex.Replace(strInput, "[\x00-\x1f]", "")
 End Function


 ' Return stringFromProfileDb if it's a Number, or "" otherwise.
 ' If mustBeInteger it must be an Integer, and if mustBePositive also it must be >= 0.
 ' If mustBePositive AndAlso Not mustBeInteger it must be >= 0.0.
 Function NumberString(ByVal stringFromProfileDb As String, ByVal mustBePositive As Boolean, ByVal mustBeInteger As Boolean) As String

   ' Nothing also returns "" here. Valid input comes back unchanged, not reformatted.
   If stringFromProfileDb = "" Then Return ""

   If Not IsNumeric(stringFromProfileDb) Then Return ""

   ' This check comes before CInt because CInt would round "2.5" to 2 and let it pass.
   If mustBeInteger And stringFromProfileDb.Contains(".") Then Return ""

   If mustBeInteger Then
      Try
         ' A value beyond the Integer range throws here and gives "".
         Dim i As Integer = CInt(stringFromProfileDb)
         If mustBePositive Then
            ' Zero passes the positive check.
            If i >= 0 Then Return stringFromProfileDb Else Return ""
         Else
            Return stringFromProfileDb
         End If
      Catch ex As Exception
         Return ""
      End Try
   Else
      Try
         Dim i As Double = CDbl(stringFromProfileDb)
         If mustBePositive Then
            If i >= 0.0 Then Return stringFromProfileDb Else Return ""
         Else
            Return stringFromProfileDb
         End If
      Catch ex As Exception
         Return ""
      End Try
   End If

 End Function


 ' Provides a topmost msgbox to ensure it isn't covered up by the BP UI 'clientform'
 Public Function topMostMsgBox(ByVal prompt As String, ByVal button As System.Windows.Forms.MessageBoxButtons, ByVal icon As System.Windows.Forms.MessageBoxIcon, ByVal title As String) As MsgBoxResult

   Dim tmmb As New TopMostMessageBox(prompt, button, icon, title)
   Return tmmb.show()

 End Function


 Sub populateComboBox(ByVal cb As System.Windows.Forms.ComboBox, ByVal listVals As List(Of Integer))
   cb.Items.Clear()
   For Each s As Integer In listVals
      cb.Items.Add(CStr(s))
   Next
 End Sub

 Sub populateComboBox(ByVal cb As System.Windows.Forms.ComboBox, ByVal listVals As List(Of String))
   cb.Items.Clear()
   For Each s As String In listVals
      ' Empty strings and Nothing are skipped, and the Clear above drops earlier items.
      If s <> "" Then cb.Items.Add(s)
   Next
 End Sub

End Module
