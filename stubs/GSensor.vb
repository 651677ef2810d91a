' Stand-in for the phone's G-sensor library (namespace Sensors). The reading, three numbers
' "X Y Z" (face up "0 0 -9.8", tilted face down "0 0 9.8"), is read from the text file named by
' the environment variable GSENSOR_FILE at each GetGVector call. With the variable unset or the
' file unreadable it throws, as a sensor that does not answer.
Namespace Global.Sensors

    Public Structure GVector
        Public X As Double
        Public Y As Double
        Public Z As Double
    End Structure

    Public Interface IGSensor
        Function GetGVector() As GVector
    End Interface

    Public Class GSensorFactory
        Public Shared Function CreateGSensor() As IGSensor
            Return New FileGSensor
        End Function
    End Class

    Friend Class FileGSensor
        Implements IGSensor

        Public Function GetGVector() As GVector Implements IGSensor.GetGVector
            Dim FileName As String = Environment.GetEnvironmentVariable("GSENSOR_FILE")
            If String.IsNullOrEmpty(FileName) Then Throw New InvalidOperationException("GSENSOR_FILE is not set")
            Dim Parts() As String = System.IO.File.ReadAllText(FileName).Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            Dim Culture As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            Dim Vector As GVector
            Vector.X = Double.Parse(Parts(0), Culture)
            Vector.Y = Double.Parse(Parts(1), Culture)
            Vector.Z = Double.Parse(Parts(2), Culture)
            Return Vector
        End Function
    End Class

End Namespace
