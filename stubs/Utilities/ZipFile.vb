' Stand-in for the zip part of the Utilities library that the program was built against, which
' is not to be had. It hands the work on to DotNetZip (Ionic.Zip), password included.
Namespace Utilities.Zip

    ''' <summary>
    ''' A new zip archive written to the file named at construction; Save overwrites that file.
    ''' </summary>
    Public Class ZipFile
        Implements IDisposable

        Private ReadOnly m_FileName As String
        Private ReadOnly m_Zip As New Ionic.Zip.ZipFile()

        Public Sub New(zipFileName As String)
            m_FileName = zipFileName
        End Sub

        ''' <summary>
        ''' Encrypts the entries added after it is set.
        ''' </summary>
        Public WriteOnly Property Password As String
            Set(value As String)
                m_Zip.Password = value
            End Set
        End Property

        Public Sub AddDirectory(directoryName As String, directoryPathInArchive As String)
            m_Zip.AddDirectory(directoryName, directoryPathInArchive)
        End Sub

        Public Sub Save()
            m_Zip.Save(m_FileName)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            m_Zip.Dispose()
        End Sub
    End Class

End Namespace
