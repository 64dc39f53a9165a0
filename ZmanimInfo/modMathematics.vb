' Degree-based trigonometry and wrapping helpers: Sine, Cosine and Tangent reduce the angle with
' Fnw360 before converting it to radians, and the arc functions return degrees. Fnw360, FNW24 and
' Fnw1 wrap values into [0,360), [0,24) and [0,1) by flooring, so negative inputs also land in
' range.
Option Explicit On

Public Module modMathematics
  Private Const YDAYS As Double = 365.2468222059779
  Private Const PI As Double = 3.14159265358979
  Private Const PI2 As Double = PI * 2
  Private Const rad As Double = 360 / PI2
  Private P As String = "٠١٢٣٤٥٦٧٨٩"

  Public Function FnRad(ByVal W As Double) As Double
    FnRad = PI / 180 * W
  End Function

  Public Function FNW24(ByVal W As Double) As Double
    FNW24 = W - Int(W / 24) * 24
  End Function

  Public Function Fnw1(ByVal W As Double) As Double
    Fnw1 = W - Int(W)
  End Function

  Public Function Sine(ByVal W As Double) As Double
    Sine = System.Math.Sin(DegToRad(Fnw360(W)))
  End Function

  Public Function Cosine(ByVal W As Double) As Double
    Cosine = System.Math.Cos(DegToRad(Fnw360(W)))
  End Function

  Public Function Tangent(ByVal W As Double) As Double
    Tangent = System.Math.Tan(DegToRad(Fnw360(W)))
  End Function

  Public Function ArcTangent(ByVal W As Double) As Double
    ArcTangent = RadToDeg(System.Math.Atan(W))
  End Function

  Public Function ArcSine(ByVal W As Double) As Double
    ' Uses the identity asin w = 2·atan(w / (1 + sqrt(1 − w²))). For example, w = 0.5 gives
    ' 2·atan(0.268) = 30 degrees.
    ArcSine = 2 * ArcTangent(W / (System.Math.Sqrt(1 - W * W) + 1 - 1.0E-22))
  End Function

  Public Function ArcCosine(ByVal W As Double) As Double
    ArcCosine = 90 - ArcSine(W)
  End Function

  Public Function Fnw360(ByVal W As Double) As Double
    Fnw360 = W - Int(W / 360) * 360
  End Function

  Public Function DegToRad(ByVal W As Double) As Double
    DegToRad = PI / 180 * W
  End Function

  Public Function RadToDeg(ByVal W As Double) As Double
    RadToDeg = rad * W
  End Function

  Public Sub Swap(ByRef a As Object, ByRef b As Object)
    Dim c As Object
    c = a
    a = b
    b = c
  End Sub

  ''' <summary>
  ''' Shifts by one only once, so only values within one unit outside [0,1] come back into range. An
  ''' input of exactly 1 stays 1.
  ''' </summary>
  Public Function X0to1(ByVal X As Double) As Double
    X0to1 = X
    If X > 1 Then X0to1 = X - 1
    If X < 0 Then X0to1 = X + 1
  End Function

  ''' <summary>
  ''' Three-point interpolation around y2, where N is measured in table intervals: N = 0 gives y2,
  ''' −1 gives y1 and 1 gives y3. Differences beyond ±300 are treated as wrapping through 360, so
  ''' 359 followed by 1 gives A = 2, not −358. The result itself is not rewrapped.
  ''' </summary>
  Public Function Yinterpolation(ByVal N As Double, _
      ByVal y1 As Double, _
      ByVal y2 As Double, _
      ByVal y3 As Double) As Double

    Dim A As Double
    Dim B As Double

    Dim C As Double

    A = y2 - y1
    If A < -300 Then A = A + 360
    If A > 300 Then A = A - 360
    B = y3 - y2
    If B < -300 Then B = B + 360
    If B > 300 Then B = B - 360
    C = B - A

    Yinterpolation = y2 + (N * (A + B + N * C)) / 2 'the final interpolation result
  End Function

End Module
