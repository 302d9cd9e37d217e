Imports System.IO
Imports System.Threading
Imports System.Text

Namespace NBmEps

    ''' <summary>
    ''' A class to read the output from a process's output stream.
    ''' </summary>
    Public Class OutputReader
        Private _rdr As StreamReader
        Private _outputBuilder As New StringBuilder
        Private _finished As Boolean = False
        Private _started As Boolean = False
        Private _lock As New Object


        ''' <summary>
        ''' Create an output reader
        ''' </summary>
        ''' <param name="rdr">A StreamReader to read text from.</param>
        ''' <remarks>As soon as the object is created, it begins reading from the output stream</remarks>
        Public Sub New(ByVal rdr As StreamReader)
            _rdr = rdr
            read()
        End Sub

        Private Sub readProcessOutput()
            Dim txt As String

            Do
                txt = _rdr.ReadLine()
                If txt Is Nothing Then Exit Do
                ' ReadLine strips line endings, so each line gets Environment.NewLine back.
                _outputBuilder.Append(txt & Environment.NewLine)
            Loop

            ' Set before the pulse, so a later Output call returns at once instead of waiting.
            SyncLock _lock
                _finished = True

                ' Wakes the thread that Output left waiting while reading was unfinished; if Output was
                ' not waiting, the pulse has no effect.
                Monitor.PulseAll(_lock)
            End SyncLock
        End Sub

        Private Sub read()
            Try
                Dim thr As New Thread(AddressOf readProcessOutput)
                thr.Start()
                _started = True
            Catch e As Exception
                _rdr.DiscardBufferedData()
            End Try
        End Sub

        ''' <summary>
        ''' Reads the output from the stream and returns it as a string
        ''' </summary>
        ''' <remarks>If this property is called before the process is finished writing output,
        ''' the calling thread will be suspended.</remarks>
        Public ReadOnly Property Output() As String
            Get
                ' If the reader thread never started, no output will arrive, so this returns an
                ' empty string rather than waiting.
                If Not _started Then Return ""

                SyncLock _lock
                    Do While Not _finished
                        Monitor.Wait(_lock)
                    Loop
                End SyncLock
                Return _outputBuilder.ToString
            End Get
        End Property

    End Class

End Namespace
