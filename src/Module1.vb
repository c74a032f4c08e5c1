Imports System.IO

Module Module1


    Private ListOfFilesToDelete As New ArrayList
    Private ListOfFoldersToDelete As New ArrayList


    Sub Main()

        ' Delete corrupt settings file
        Try
            Dim SettingsFile As String = "C:\Program Files\Agilent\Optical Dispersion Analyzer\LastState.oda"
            ' File.Delete fails on a read-only file, so the attribute is cleared first; a missing
            ' file throws here and is ignored.
            IO.File.SetAttributes(SettingsFile, FileAttributes.Normal) 'set the file attribute to normal from read only
            IO.File.Delete(SettingsFile)
        Catch ex As Exception
            ' do nothing
        End Try

        ' Search for and identify shortcuts we want deleted
        Dim FileName As String
        Dim FolderName As String
        Dim StartFolder As String
        Try
            StartFolder = "C:\Documents and Settings"
            FileName = "Agilent Network Analyzer"
            'obtain a list of folders and files to delete
            DirSearch(StartFolder, FileName)
            FileName = "Network Analyzer.lnk"
            FileSearch(StartFolder, FileName)

            'remove identified directories
            For Each FolderName In ListOfFoldersToDelete

                Console.WriteLine("Deleting Folder:" + FolderName)
                DeleteFolderContents(FolderName, "xyzzy")
                ' The non-recursive Directory.Delete needs an empty folder; a folder that can't be
                ' deleted is skipped, not the remaining folders and files.
                Try
                    Directory.Delete(FolderName)
                Catch ex As Exception
                    Debug.WriteLine(ex.Message)
                End Try
            Next


            'remove identified files
            For Each FileName In ListOfFilesToDelete
                Console.WriteLine("Item:" + FileName)
                ' A shortcut inside a deleted folder is gone already.
                If File.Exists(FileName) Then File.Delete(FileName)
            Next
        Catch ex As Exception
            ' do nothing
        End Try

    End Sub


    Public Sub FileSearch(ByVal sDir As String, ByVal sFilename As String)
        Dim d As String, f As String
        Try
            ' Only subfolders of sDir are scanned, not sDir itself; an unreadable branch is
            ' skipped, not the whole search.
            For Each d In Directory.GetDirectories(sDir)
                For Each f In Directory.GetFiles(d, sFilename)
                    ListOfFilesToDelete.Add(f)
                Next
                FileSearch(d, sFilename)
            Next
        Catch ex As Exception
            Debug.WriteLine(ex.Message)
        End Try
    End Sub

    Public Sub DirSearch(ByVal sDir As String, ByVal sDirToFind As String)
        Dim d As String
        Try
            For Each d In Directory.GetDirectories(sDir)
                If Path.GetFileName(d) = sDirToFind Then
                    ListOfFoldersToDelete.Add(d)
                End If
                DirSearch(d, sDirToFind)
            Next
        Catch excpt As Exception
            Debug.WriteLine(excpt.Message)
        End Try
    End Sub

    Public Sub DeleteFolderContents(ByVal FolderName As String, ByVal Password As String)
        ' Any other value returns without deleting anything.
        If Password <> "xyzzy" Then
            Exit Sub
        End If
        Dim FileName As String
        Dim SubFolder As String
        Try
            For Each FileName In Directory.GetFiles(FolderName)
                File.SetAttributes(FileName, FileAttributes.Normal) 'File.Delete fails on a read-only file
                File.Delete(FileName)
            Next
            For Each SubFolder In Directory.GetDirectories(FolderName)
                DeleteFolderContents(SubFolder, "xyzzy") 'recurse
                ' The subfolder must be emptied before this non-recursive delete.
                Directory.Delete(SubFolder)
            Next
        Catch ex As Exception

        End Try
    End Sub

End Module
