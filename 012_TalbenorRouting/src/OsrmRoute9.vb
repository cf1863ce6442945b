' Holds a parsed route result (waypoints, routes made of legs, legs made of steps, each step with
' a maneuver and intersections) and turns it into numbered, readable driving directions.
' GetDirections walks routes, then legs, then steps in order. For each step it formats the
' distance in metric or imperial units through RoutingHelpers, picks a sentence by the maneuver
' type, and appends a DirectionPoint to the caller's list. It also sums the route distances into a
' total string returned by reference. DirectionFromBearing turns a numeric bearing into a compass
' label for departure steps, and routes must be set before GetDirections runs, since iterating
' Nothing throws.
#Region "Route 7 Classes"
Public Class OsrmRoute9
    Public Class Intersection
        Public Property location As Double()
        Public Property bearings As List(Of Double)
        Public Property entry As Boolean()
        Public Property out As Integer
        ''' <summary>
        ''' The In keyword needs brackets here, and the nullable type lets this value be absent
        ''' while the other fields are always present.
        ''' </summary>
        Public Property [in] As Integer?
    End Class

    Public Class Leg
        Public Property distance As Double
        Public Property duration As Double
        Public Property weight As Double
        Public Property summary As String
        Public Property steps As List(Of aStep)
    End Class

    Public Class Maneuver
        Public Property type As String
        Public Property modifier As String
        Public Property location As Double()
        Public Property bearing_before As Double
        Public Property bearing_after As Double
        ''' <summary>
        ''' Brackets escape the Exit keyword; this value is only read by the roundabout-style case
        ''' in GetDirections.
        ''' </summary>
        Public Property [exit] As Integer
    End Class

    ''' <summary>
    ''' Takes a string, so a Double bearing is converted to text first. A fractional value such as
    ''' 90.5 then fails Convert.ToInt32 and gets the catch label. Null or whitespace input returns
    ''' String.Empty, and integers outside 0 to 360 match no branch and also return String.Empty.
    ''' </summary>
    Public Shared Function DirectionFromBearing(ByVal Bearing As String) As String
        Dim direction As String = String.Empty
        If Not String.IsNullOrWhiteSpace(Bearing) Then
            Try
                Dim degrees As Integer = Convert.ToInt32(Bearing)
                ' Eight sectors, each 40 or 50 degrees wide, with inclusive ends on the cardinal
                ' sectors. For example, 20 falls in the first sector, 45 falls in the second (20 <
                ' 45 < 70), and 110 falls in the third.
                If degrees >= 0 And degrees <= 20 Then
                    direction = ResourceStrings.fb(480946119)
                ElseIf degrees > 20 And degrees < 70 Then
                    direction = ResourceStrings.fb(480946131)
                ElseIf degrees >= 70 And degrees <= 110 Then
                    direction = ResourceStrings.fb(480945952)
                ElseIf degrees > 110 And degrees < 160 Then
                    direction = ResourceStrings.fb(480945967)
                ElseIf degrees >= 160 And degrees <= 200 Then
                    direction = ResourceStrings.fb(480945980)
                ElseIf degrees > 200 And degrees < 250 Then
                    direction = ResourceStrings.fb(480945928)
                ElseIf degrees >= 250 And degrees <= 290 Then
                    direction = ResourceStrings.fb(480945945)
                ElseIf degrees > 290 And degrees < 340 Then
                    direction = ResourceStrings.fb(480946020)
                ElseIf degrees >= 340 And degrees <= 360 Then
                    ' The 340 to 360 band reuses the label for 0 to 20, so the sector that spans
                    ' north wraps around zero.
                    direction = ResourceStrings.fb(480946119)
                End If
            Catch ex As Exception
                ' A bearing that is not an integer string, or that overflows Int32, gets this
                ' fallback label instead of throwing to the caller.
                direction = ResourceStrings.fb(480946037)
            End Try
        End If
        Return direction
    End Function

    ''' <summary>
    ''' Appends to RouteDirections without clearing it, so a reused list keeps its old entries.
    ''' TotalDistance is only overwritten when the summed distance is positive; otherwise the
    ''' caller's value stays.
    ''' </summary>
    Public Sub GetDirections(ByVal RouteDirections As ArrayList, ByRef TotalDistance As String, ByVal bMetric As Boolean)


        ' Running step counter shared across every route and leg, so indices keep increasing
        ' rather than restarting at each leg.
        Dim step1 As Integer = 0
        Dim TotalDistanceDouble As Double = 0
        For Each route In routes
            Dim dTotal As Double = 0
            ' The Double distance is converted to text and parsed back; a failed parse simply adds
            ' nothing to the total.
            If Double.TryParse(route.distance, dTotal) Then
                TotalDistanceDouble += dTotal
            End If
            For Each leg In route.legs
                For Each instruction In leg.steps
                    Dim direction As String = Nothing
                    Dim Distance As String = Nothing
                    If bMetric Then
                        Distance = RoutingHelpers.FormatMetricDistance(Double.Parse(instruction.distance))
                    Else
                        Distance = RoutingHelpers.FormatImperialDistance(Double.Parse(instruction.distance))
                    End If
                    ' The first matching case wins. Some case values are looked up by number at
                    ' run time rather than written as literals.
                    Select Case instruction.maneuver.type
                        Case "depart"
                            ' For example, a bearing_after of 45 on a step named Main St gives
                            ' "Head <second-sector label> on Main St for <formatted distance>".
                            direction = String.Format("Head {0} on {1} for {2}", DirectionFromBearing(instruction.maneuver.bearing_after), instruction.name, Distance)
                        Case "arrive"
                            direction = ResourceStrings.fb(480946263)
                        Case "turn"
                            direction = String.Format("Turn {0} on to {1} after {2}.", instruction.maneuver.modifier, instruction.name, Distance)
                        Case ResourceStrings.fb(480946352)
                            direction = String.Format(ResourceStrings.fb(480946667), instruction.maneuver.modifier, instruction.name, Distance)
                        Case ResourceStrings.fb(480946310)
                            direction = String.Format(ResourceStrings.fb(480946474), instruction.name, Distance)
                        Case ResourceStrings.fb(480946321)
                            direction = String.Format(ResourceStrings.fb(480946453), instruction.maneuver.modifier, instruction.name, Distance)
                        Case ResourceStrings.fb(480946333)
                            direction = String.Format(ResourceStrings.fb(480946503), instruction.maneuver.modifier, instruction.name, Distance)
                        Case ResourceStrings.fb(480946415)
                            direction = String.Format(ResourceStrings.fb(480946864), instruction.maneuver.modifier, instruction.name, Distance)
                        Case "fork"
                            direction = String.Format("At the fork {0} on to {1} after {2}.", instruction.maneuver.modifier, instruction.name, Distance)
                        ' Two maneuver types share one sentence that uses only the distance, with
                        ' no street name or modifier.
                        Case ResourceStrings.fb(480946373), ResourceStrings.fb(480946394)
                            direction = String.Format(ResourceStrings.fb(480946900), Distance)
                        Case ResourceStrings.fb(480946215)
                            direction = String.Format(ResourceStrings.fb(480946751), instruction.maneuver.modifier, instruction.name, Distance)
                        Case ResourceStrings.fb(480946233), ResourceStrings.fb(480946195)
                            ' Uses the maneuver's exit number in place of the modifier.
                            direction = String.Format(ResourceStrings.fb(480946814), instruction.maneuver.[exit], instruction.name, Distance)
                        Case ResourceStrings.fb(480946273)
                            ' One modifier value gets a sentence without the street name, and
                            ' every other modifier includes the name.
                            If instruction.maneuver.modifier = ResourceStrings.fb(480947072) Then
                                direction = String.Format(ResourceStrings.fb(480947084), instruction.maneuver.modifier, Distance)
                            Else
                                direction = String.Format(ResourceStrings.fb(480947188), instruction.maneuver.modifier, instruction.name, Distance)
                            End If
                        Case Else
                            ' Unrecognised types still yield an entry, built from the raw type,
                            ' modifier, both bearings and the unformatted distance.
                            direction = String.Format(ResourceStrings.fb(480947162), instruction.name, instruction.maneuver.type, instruction.maneuver.modifier, instruction.maneuver.bearing_before, instruction.maneuver.bearing_after, instruction.distance)
                    End Select
                    ' Incremented before use, so the first entry gets Index 1.
                    step1 += 1
                    Dim RouteDirection As New RoutingHelpers.DirectionPoint
                    With RouteDirection
                        .Index = step1
                        .Label = direction
                    End With
                    RouteDirections.Add(RouteDirection)

                Next
            Next
        Next
        ' For example, two routes of 1200 and 800 sum to 2000, which is formatted once in the
        ' chosen units. A total of zero leaves TotalDistance unchanged.
        If TotalDistanceDouble > 0 Then
            If bMetric Then
                TotalDistance = String.Format("Total Distance : {0}", RoutingHelpers.FormatMetricDistance(TotalDistanceDouble))
            Else
                TotalDistance = String.Format("Total Distance : {0}", RoutingHelpers.FormatImperialDistance(TotalDistanceDouble))
            End If

        End If

    End Sub

    Public Class Route
        Public Property distance As Double
        Public Property duration As Double
        Public Property weight As Double
        Public Property weight_name As String
        Public Property geometry As String
        Public Property legs As List(Of Leg)
    End Class

    Public Class Waypoint
        Public Property location As Double()
        Public Property name As String
        Public Property hint As String
    End Class

    ''' <summary>
    ''' Deserialised alongside routes, but GetDirections never reads it.
    ''' </summary>
    Public Property waypoints As Waypoint()

    Public Property routes As List(Of Route)

    Public Property code As String

    Public Class aStep
        Public Property mode As String
        Public Property distance As Double
        Public Property duration As Double
        Public Property intersections As List(Of Intersection)
        Public Property geometry As String
        Public Property weight As Double
        Public Property driving_side As String
        Public Property maneuver As Maneuver
        Public Property name As String
        Public Property ref As String
    End Class

End Class

#End Region
