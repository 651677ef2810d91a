' Plays WAV audio through the coredll PlaySound function, from a file path, synchronously or
' asynchronously, or from an embedded resource held in memory. One import takes a path string and
' another takes a byte array, and SND_MEMORY tells the function to treat the argument as WAV data.
' Stopping passes a null path with SND_PURGE.
Imports System.IO
Imports System.Runtime.InteropServices
Public Class Sound
    ''' <summary>
    ''' PlaySound Win32 function with secondary buffer
    ''' </summary>
    <DllImport("CoreDll.DLL", EntryPoint:="PlaySound", SetLastError:=True)>
    Private Shared Function PlaySound( _
     ByVal szSound As Byte(), _
     ByVal hMod As IntPtr, _
     ByVal flags As Integer _
    ) As Integer
    End Function

    ''' <summary>
    ''' Holds the last embedded sound so the bytes stay referenced after the asynchronous call
    ''' returns, while playback may still read them; each embedded play replaces it.
    ''' </summary>
    Private m_soundBytes As Byte()


    <DllImport("Coredll", EntryPoint:="PlaySound", SetLastError:=True)>
  Public Shared Function PlaySound(ByVal pszSound As String, ByVal hMod As IntPtr, ByVal flags As Integer) As Boolean
  End Function

    ''' <summary> PlaySound Win32 function </summary>
    ''' <param name="wavfile"> filename.WAV </param>
    Public Sub PlayWavFile(ByVal wavfile As String)
        ' SND_SYNC makes the call return only after the sound ends, and SND_NOWAIT makes it return
        ' at once if the sound driver is busy.
        Dim fls As PlaySoundFlags = PlaySoundFlags.SND_SYNC Or PlaySoundFlags.SND_NOWAIT Or PlaySoundFlags.SND_FILENAME
        PlaySound(wavfile, IntPtr.Zero, fls)
    End Sub
    Public Sub PlayWavFileAsync(ByVal wavfile As String)
        Dim fls As PlaySoundFlags = PlaySoundFlags.SND_ASYNC Or PlaySoundFlags.SND_NOWAIT Or PlaySoundFlags.SND_FILENAME
        PlaySound(wavfile, IntPtr.Zero, fls)
    End Sub

    ''' <summary> PlaySound Win32 function to stop (wavfile = null) </summary>
    Public Sub PlayWavStop()
        PlaySound(DirectCast(Nothing, String), IntPtr.Zero, PlaySoundFlags.SND_PURGE)
    End Sub
    ''' <summary>
    ''' The caller's flags are passed unchanged, so the caller must include SND_FILENAME for the
    ''' string to be read as a path.
    ''' </summary>
    Public Sub PlayWavFileAsync(ByVal wavfile As String, ByVal Flags As PlaySoundFlags)
        PlaySound(wavfile, IntPtr.Zero, Flags)
    End Sub
    Public Sub PlayWavEmbeddedRescAsync(ByVal rescName As String)
        ' embedded wave resource is played from memory
        ' useful if your afraid to forget the .WAV file
        Dim strmSound As System.IO.Stream = Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(String.Format("{0}.Resources.{1}", Me.GetType().Namespace, rescName))
        ' The upper bound is Length - 1, so the array holds exactly Length bytes.
        m_soundBytes = New Byte(strmSound.Length - 1) {}
        strmSound.Read(m_soundBytes, 0, strmSound.Length)
        strmSound.Close()
        PlaySound(m_soundBytes, IntPtr.Zero, PlaySoundFlags.SND_ASYNC Or PlaySoundFlags.SND_MEMORY)
    End Sub

    ''' <summary>
    ''' These members are bit flags that are combined with Or and passed as the PlaySound flags
    ''' argument.
    ''' </summary>
    Public Enum PlaySoundFlags As Integer
        SND_SYNC = 0
        SND_ASYNC = 1
        SND_NODEFAULT = 2
        SND_MEMORY = 4
        SND_LOOP = 8
        SND_NOSTOP = 16
        SND_NOWAIT = 8192
        SND_ALIAS = 65536
        SND_ALIAS_ID = 1114112
        SND_FILENAME = 131072
        SND_RESOURCE = 262148
        SND_PURGE = 64
    End Enum

End Class
