' Turns a picked preset shape or typed parametric equations x(p), y(p), z(p) into a chain of line
' elements in the current model. Clicking a preset in lstPredefined asks for its dimensions and
' fills the equation, range, element-count and spacing controls, and the Apply button reads those
' same controls back. Apply evaluates the equations at evenly spaced p values, or at p values
' spread by curve length through an interpolation table, and adds nodes and linear or quadratic
' line elements. The shared UnitControl sets the unit in which the evaluated coordinates are read.
Option Strict On
Imports System.Drawing.Color

Friend Class frmEquationCurve
    ''' <summary>
    ''' Each constant is both the text shown in lstPredefined and the value that lstPredefined_Click
    ''' matches in its Select Case, so changing one string changes both the display and the
    ''' matching.
    ''' </summary>
    Private Const PreDefLine As String = "Straight line"
    Private Const PreDefCenterStartEndArc As String = "Center and start point arc"
    Private Const PreDef3PtArc As String = "Three point arc"
    Private Const PreDefEllipse As String = "Circle/ellipse"
    Private Const PreDefParabola As String = "Parabola"

    ''' <summary>
    ''' Built from a length UnitClass in Load and rebuilt after every preset click; cmdApply_Click
    ''' reads its unit to convert each evaluated coordinate to native units.
    ''' </summary>
    Private UnitControl As UnitChooserControl
    ''' <summary>
    ''' Fills the preset list with icons and places a fresh unit chooser at the position of
    ''' txtUnitsLocation, which acts only as a placeholder for the location.
    ''' </summary>
    Private Sub frmEquationCurve_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        'Set up lstPredefined:
        ImageList1.ImageSize = New System.Drawing.Size(CInt(16 * frmMain.ManualDisplayScaleFactor), CInt(16 * frmMain.ManualDisplayScaleFactor))
        'Populate the available thumbnail icons
        ImageList1.Images.Clear()
        ' The colour argument marks light-grey pixels of each icon as transparent; the order of
        ' these Add calls sets the image indices that the list items use below.
        ImageList1.Images.Add(My.Resources.StraightLineIcon, FromArgb(192, 192, 192))
        ImageList1.Images.Add(My.Resources.ArcCenterStart, FromArgb(192, 192, 192))
        ImageList1.Images.Add(My.Resources.Arc3Point, FromArgb(192, 192, 192))
        ImageList1.Images.Add(My.Resources.EllipseIcon, FromArgb(192, 192, 192))
        ImageList1.Images.Add(My.Resources.ParabolaIcon, FromArgb(192, 192, 192))

        lstPredefined.Items.Clear()
        ' The second argument is an index into ImageList1, so the items must stay in the same
        ' order as the icons added above.
        lstPredefined.Items.Add(PreDefLine, 0)
        lstPredefined.Items.Add(PreDefCenterStartEndArc, 1)
        lstPredefined.Items.Add(PreDef3PtArc, 2)
        lstPredefined.Items.Add(PreDefEllipse, 3)
        lstPredefined.Items.Add(PreDefParabola, 4)

        'Set up UnitControl
        grpGeometry.Controls.Remove(UnitControl)
        ' The initial unit comes from the program's default unit system, while a preset click
        ' later resets it to SI.
        Dim LengthUnit = New UnitClass(QuantityType.First)
        LengthUnit.ChangeUnit(CommonCode.DefaultUnitSystem)

        UnitControl = LengthUnit.UIEditControl
        grpGeometry.Controls.Add(UnitControl)
        ' The unit control is created in code, so it is positioned by copying the location of the
        ' txtUnitsLocation placeholder.
        UnitControl.Location = txtUnitsLocation.Location
    End Sub


    ''' <summary>
    ''' Each case shows a CustomInputBox whose Object array holds triples of caption, default value
    ''' and quantity type; the Doubles come back in the same order, and Nothing comes back when no
    ''' result is given. Only the form controls are changed here; no geometry is made until Apply.
    ''' </summary>
    Private Sub lstPredefined_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lstPredefined.Click
        ' Clicking empty space in the list leaves nothing selected, so the handler stops before it
        ' reaches the unit reset at the end.
        If Not lstPredefined.SelectedItems.Count > 0 Then Exit Sub

        Dim InputBoxResults() As Double

        Select Case lstPredefined.SelectedItems.Item(0).Text
            Case PreDefLine
                InputBoxResults = CommonCode.CustomInputBox(PreDefLine, My.Resources.StraightLine, New Object() {"X1", 0,
                                                         QuantityType.First,
                                                         "Y1", 0,
                                                         QuantityType.First,
                                                         "Z1", 0,
                                                         QuantityType.First,
                                                         "X2", 0,
                                                         QuantityType.First,
                                                         "Y2", 0,
                                                         QuantityType.First,
                                                         "Z2", 0,
                                                         QuantityType.First,
                                                         "Number of nodes", 2,
                                                         QuantityType.Dimensionless})
                'Generate the equations
                If InputBoxResults IsNot Nothing Then
                    ' The straight line runs p from 0 to 1 so that p=0 gives point 1 and p=1 gives
                    ' point 2, as a linear blend of the two end points.
                    txtPmin.Text = "0"
                    txtPmax.Text = "1"

                    ' For example, X1=2 and X2=5 give "2*(1-p) + 5*p", which is 2 at p=0 and 5 at
                    ' p=1.
                    txtXeqn.Text = CStr(InputBoxResults(0)) & "*(1-p) + " & CStr(InputBoxResults(3)) & "*p"
                    txtYeqn.Text = CStr(InputBoxResults(1)) & "*(1-p) + " & CStr(InputBoxResults(4)) & "*p"
                    txtZeqn.Text = CStr(InputBoxResults(2)) & "*(1-p) + " & CStr(InputBoxResults(5)) & "*p"

                    optCurveLength.Checked = True
                    ' The elements are one fewer than the nodes and never negative; 2 nodes give 1
                    ' element, and 0 or 1 node give 0. Spacing by curve length is chosen for the
                    ' line.
                    txtNumElem.Text = CStr(Math.Max(InputBoxResults(6) - 1, 0))
                End If


            Case PreDef3PtArc
                InputBoxResults = CommonCode.CustomInputBox(PreDef3PtArc, Nothing, New Object() {"Start Point X", 1,
                                                         QuantityType.First,
                                                         "Start Point Y", 0,
                                                         QuantityType.First,
                                                         "Start Point Z", 0,
                                                         QuantityType.First,
                                                         "End Point X", -1,
                                                         QuantityType.First,
                                                         "End Point Y", 0,
                                                         QuantityType.First,
                                                         "End Point Z", 0,
                                                         QuantityType.First,
                                                         "Other Point X", 0,
                                                         QuantityType.First,
                                                         "Other Point Y", 1,
                                                         QuantityType.First,
                                                         "Other Point Z", 0,
                                                         QuantityType.First,
                                                         "Number of Nodes", 4,
                                                         QuantityType.Dimensionless})

                If InputBoxResults IsNot Nothing Then
                    'Generate the equations
                    ''Move start, end, and other points to a coordinate system with the start point on the +X axis and the other point in the +Y direction


                    Dim StartPt As New VectorDouble(InputBoxResults(0), InputBoxResults(1), InputBoxResults(2))
                    Dim EndPt As New VectorDouble(InputBoxResults(3), InputBoxResults(4), InputBoxResults(5))
                    Dim OtherPt As New VectorDouble(InputBoxResults(6), InputBoxResults(7), InputBoxResults(8))

                    'Axes
                    Dim Y As New VectorDouble
                    Dim X As New VectorDouble
                    Dim Z As New VectorDouble


                    ' The cross product of the two chords from the end point is the normal of the
                    ' plane through all three points; it is zero if the points are collinear.
                    Y = StartPt.Minus(EndPt).Cross(OtherPt.Minus(EndPt))
                    Y.Normalize()
                    ' The local X axis points from the end point toward the start point, and the
                    ' local Z axis made next is the in-plane direction perpendicular to it.
                    X = StartPt.Minus(EndPt).Normalized()
                    Z = Y.Cross(X)

                    ' The rows are X, then Z, then the normal Y, so the first two transformed
                    ' coordinates lie in the arc's plane and the third is the same for all three
                    ' points. With the defaults (1,0,0), (-1,0,0) and (0,1,0) the matrix is the
                    ' identity.
                    Dim CoordinateTransforMatrix As New LittleMatrix(3, 3)
                    CoordinateTransforMatrix(1, 1) = X.X
                    CoordinateTransforMatrix(1, 2) = X.Y
                    CoordinateTransforMatrix(1, 3) = X.Z
                    CoordinateTransforMatrix(2, 1) = Z.X
                    CoordinateTransforMatrix(2, 2) = Z.Y
                    CoordinateTransforMatrix(2, 3) = Z.Z
                    CoordinateTransforMatrix(3, 1) = Y.X
                    CoordinateTransforMatrix(3, 2) = Y.Y
                    CoordinateTransforMatrix(3, 3) = Y.Z

                    'Transform the coordinates 
                    CoordinateTransforMatrix.TimesVector(StartPt.X, StartPt.Y, StartPt.Z)
                    CoordinateTransforMatrix.TimesVector(EndPt.X, EndPt.Y, EndPt.Z)
                    CoordinateTransforMatrix.TimesVector(OtherPt.X, OtherPt.Y, OtherPt.Z)

                    Dim Radius As Double
                    Dim Area As Double

                    Dim LengthA As Double
                    Dim LengthB As Double
                    Dim LengthC As Double
                    ' These distances use only the first two transformed coordinates, which is
                    ' enough because the three points share the third one.
                    LengthA = Math.Sqrt((StartPt.X - EndPt.X) ^ 2 + (StartPt.Y - EndPt.Y) ^ 2)
                    LengthB = Math.Sqrt((StartPt.X - OtherPt.X) ^ 2 + (StartPt.Y - OtherPt.Y) ^ 2)
                    LengthC = Math.Sqrt((OtherPt.X - EndPt.X) ^ 2 + (OtherPt.Y - EndPt.Y) ^ 2)

                    'Use Heron's Formula to find the area of a triangle given the lengths of the sides.
                    Dim s As Double
                    ' With the defaults the sides are 2, √2 and √2, so s = 1+√2, the area is 1 and
                    ' the radius is 2·√2·√2/(4·1) = 1.
                    s = 1 / 2 * (LengthA + LengthB + LengthC)
                    Area = Math.Sqrt(s * (s - LengthA) * (s - LengthB) * (s - LengthC))

                    'The radius can be found by using the equation for the area of a triangle and using LeghtsC as the base.
                    Radius = LengthA * LengthB * LengthC / (4 * Area)


                    'Find the center and associated radius
                    Dim Hx1 As Double
                    Dim Hx2 As Double
                    Dim Ky1 As Double
                    Dim Ky2 As Double
                    ' Both candidate centres lie on the perpendicular bisector of the chord from
                    ' the start point to the other point, at distance sqrt(R² − (b/2)²) from its
                    ' midpoint, one on each side. With the defaults they are (0,0) and (1,1).
                    Hx1 = (StartPt.X + OtherPt.X) / 2 + Math.Sqrt(Radius ^ 2 - (LengthB / 2) ^ 2) * (StartPt.Y - OtherPt.Y) / (LengthB)
                    Ky1 = (StartPt.Y + OtherPt.Y) / 2 + Math.Sqrt(Radius ^ 2 - (LengthB / 2) ^ 2) * (OtherPt.X - StartPt.X) / (LengthB)

                    Hx2 = (StartPt.X + OtherPt.X) / 2 - Math.Sqrt(Radius ^ 2 - (LengthB / 2) ^ 2) * (StartPt.Y - OtherPt.Y) / (LengthB)
                    Ky2 = (StartPt.Y + OtherPt.Y) / 2 - Math.Sqrt(Radius ^ 2 - (LengthB / 2) ^ 2) * (OtherPt.X - StartPt.X) / (LengthB)

                    Dim Hx As Double
                    Dim Ky As Double
                    ' The candidate whose squared distance to the end point best matches R² is
                    ' kept. For the defaults, (0,0) misses by 0 and (1,1) misses by 4, so (0,0) is
                    ' the centre.
                    If Math.Abs((Hx1 - EndPt.X) ^ 2 + (Ky1 - EndPt.Y) ^ 2 - Radius ^ 2) < Math.Abs((Hx2 - EndPt.X) ^ 2 + (Ky2 - EndPt.Y) ^ 2 - Radius ^ 2) Then
                        Hx = Hx1
                        Ky = Ky1
                    Else
                        Hx = Hx2
                        Ky = Ky2
                    End If
                    ' The centre lies in the plane of the transformed points, so it takes their
                    ' shared third coordinate.
                    Dim Kz As Double = StartPt.Z

                    Dim theta1 As Double
                    Dim theta2 As Double
                    ' Angles are measured around the centre in the local plane, between −π and π;
                    ' the defaults give theta1 = 0 and theta2 = π.
                    theta1 = Math.Atan2(StartPt.Y - Ky, StartPt.X - Hx)
                    theta2 = Math.Atan2(EndPt.Y - Ky, EndPt.X - Hx)

                    ''x = X_C + a1*R*cos(theta)
                    ''y = Y_C + a2*R*sin(theta)
                    Dim OriginTranslation As Double
                    Dim XTranslation As Double
                    Dim YTranslation As Double
                    ' The transposed matrix maps the local centre back to global coordinates; the
                    ' three outputs, in the order given, become the constant terms of the X, Y and
                    ' Z equations below.
                    CoordinateTransforMatrix.TransposeTimes(Hx, Ky, Kz, OriginTranslation, YTranslation, XTranslation)
                    'Weird found that it didn't work without the "If theta1" statement
                    If theta1 < 0 Then
                        ' When the start angle is negative, the end angle is given one extra full
                        ' turn of 360 degrees.
                        txtPmax.Text = CStr(theta2 * 180 / Math.PI + 360) & "*pi/180"
                    Else
                        txtPmax.Text = CStr(theta2 * 180 / Math.PI) & "*pi/180"
                    End If
                    ' The range is written in degrees times pi/180, so the defaults give p from
                    ' 0*pi/180 to 180*pi/180.
                    txtPmin.Text = CStr(theta1 * 180 / Math.PI) & "*pi/180"
                    'Apply Rotation Matrix
                    txtXeqn.Text = CStr(OriginTranslation) & " + " & CStr(CoordinateTransforMatrix(1, 1)) & "*" & CStr(Radius) & "*cos(p) + " & CStr(CoordinateTransforMatrix(2, 1)) & "*" & CStr(Radius) & "*sin(p)"
                    txtYeqn.Text = CStr(YTranslation) & " + " & CStr(CoordinateTransforMatrix(1, 2)) & "*" & CStr(Radius) & "*cos(p) + " & CStr(CoordinateTransforMatrix(2, 2)) & "*" & CStr(Radius) & "*sin(p)"
                    txtZeqn.Text = CStr(XTranslation) & " + " & CStr(CoordinateTransforMatrix(1, 3)) & "*" & CStr(Radius) & "*cos(p) + " & CStr(CoordinateTransforMatrix(2, 3)) & "*" & CStr(Radius) & "*sin(p)"

                    optFollowP.Checked = True
                    ' Unlike the straight line, this does not clamp at zero, so 1 node gives 0
                    ' elements and 0 nodes give −1.
                    txtNumElem.Text = CStr(InputBoxResults(9) - 1)
                End If

            Case PreDefCenterStartEndArc
                InputBoxResults = CommonCode.CustomInputBox(PreDefCenterStartEndArc, Nothing, New Object() {"Center X", 0,
                                                         QuantityType.First,
                                                         "Center Y", 0,
                                                         QuantityType.First,
                                                         "Center Z", 0,
                                                         QuantityType.First,
                                                         "Start Point X", 1,
                                                         QuantityType.First,
                                                         "Start Point Y", 0,
                                                         QuantityType.First,
                                                         "Start Point Z", 0,
                                                         QuantityType.First,
                                                         "End Point X", 0,
                                                         QuantityType.First,
                                                         "End Point Y", 1,
                                                         QuantityType.First,
                                                         "End Point Z", 0,
                                                         QuantityType.First,
                                                         "Number of Nodes", 4,
                                                         QuantityType.Dimensionless})

                If InputBoxResults IsNot Nothing Then

                    'Generate the equations
                    ''Move start, end, and other points to a coordinate system with the start point on the +X axis and the other point in the +Y direction


                    Dim Center As New VectorDouble(InputBoxResults(0), InputBoxResults(1), InputBoxResults(2))
                    Dim StartPt As New VectorDouble(InputBoxResults(3), InputBoxResults(4), InputBoxResults(5))
                    Dim EndPt As New VectorDouble(InputBoxResults(6), InputBoxResults(7), InputBoxResults(8))

                    'Axes
                    Dim Z As New VectorDouble
                    Dim X As New VectorDouble
                    Dim Y As New VectorDouble

                    Dim CenterX As Double
                    Dim CenterY As Double
                    Dim CenterZ As Double

                    ' The normal comes from the cross product of the radius vectors to the start
                    ' and end points; it is zero when the three points are collinear, as with a
                    ' half-circle.
                    Z = StartPt.Minus(Center).Cross(EndPt.Minus(Center))
                    Z.Normalize()
                    ' Fallback for a zero normal, as when start, center and end lie on one line. A
                    ' start point more than 10 times farther from the center along Z than its XY
                    ' distance from the center gives the YZ plane; anything else gives the XY plane.
                    If Z.Magnitude = 0 Then
                        If Math.Abs(StartPt.Z - Center.Z) > Math.Sqrt((StartPt.X - Center.X) ^ 2 + (StartPt.Y - Center.Y) ^ 2) * 10 Then
                            'Circle is in YZ plane
                            Z = VectorDouble.UnitAxis(AxisType.X)
                        Else

                            'Circle is in XY plane
                            Z = VectorDouble.UnitAxis(AxisType.Z)
                        End If
                    End If
                    ' The start point sets the local X axis, so the arc begins at p = 0.
                    X = StartPt.Minus(Center).Normalized()

                    ' The message is only shown; the code below still runs with a zero X axis.
                    If X.Magnitude = 0 Then MsgBox("Error: Start point and center point cannot be the same.")

                    'Y Axis
                    Y = Z.Cross(X)

                    ' The rows are X, Y and Z in order, so transformed points have their in-plane
                    ' position in the first two coordinates.
                    Dim CoordinateTransforMatrix As New LittleMatrix(3, 3)
                    CoordinateTransforMatrix(1, 1) = X.X
                    CoordinateTransforMatrix(1, 2) = X.Y
                    CoordinateTransforMatrix(1, 3) = X.Z
                    CoordinateTransforMatrix(2, 1) = Y.X
                    CoordinateTransforMatrix(2, 2) = Y.Y
                    CoordinateTransforMatrix(2, 3) = Y.Z
                    CoordinateTransforMatrix(3, 1) = Z.X
                    CoordinateTransforMatrix(3, 2) = Z.Y
                    CoordinateTransforMatrix(3, 3) = Z.Z

                    'Transform the coordinates 
                    CenterX = Center.X
                    CenterY = Center.Y
                    CenterZ = Center.Z
                    CoordinateTransforMatrix.TimesVector(CenterX, CenterY, CenterZ)
                    CoordinateTransforMatrix.TimesVector(StartPt.X, StartPt.Y, StartPt.Z)
                    CoordinateTransforMatrix.TimesVector(EndPt.X, EndPt.Y, EndPt.Z)


                    ' In the local frame the start point lies on the +X axis from the centre, so
                    ' this difference is the radius. The defaults, centre 0, start (1,0,0) and end
                    ' (0,1,0), give R = 1.
                    Dim R As Double = StartPt.X - CenterX
                    ' This is the end point's angle from the start direction, between −π and π.
                    ' The defaults give π/2, so p runs from 0 to 90*pi/180; an end point on the −Y
                    ' side gives a negative upper limit.
                    Dim theta As Double = Math.Atan2(EndPt.Y - CenterY, EndPt.X - CenterX)



                    txtPmin.Text = "0"
                    txtPmax.Text = CStr(theta * 180 / Math.PI) & "*pi/180"
                    'Apply Rotation Matrix
                    txtXeqn.Text = CStr(Center.X) & " + " & CStr(CoordinateTransforMatrix(1, 1)) & "*" & CStr(R) & "*cos(p) + " & CStr(CoordinateTransforMatrix(2, 1)) & "*" & CStr(R) & "*sin(p)"
                    txtYeqn.Text = CStr(Center.Y) & " + " & CStr(CoordinateTransforMatrix(1, 2)) & "*" & CStr(R) & "*cos(p) + " & CStr(CoordinateTransforMatrix(2, 2)) & "*" & CStr(R) & "*sin(p)"
                    txtZeqn.Text = CStr(Center.Z) & " + " & CStr(CoordinateTransforMatrix(1, 3)) & "*" & CStr(R) & "*cos(p) + " & CStr(CoordinateTransforMatrix(2, 3)) & "*" & CStr(R) & "*sin(p)"

                    optFollowP.Checked = True
                    ' Like the three-point arc, the count is nodes minus one with no lower bound.
                    txtNumElem.Text = CStr(InputBoxResults(9) - 1)

                End If


            Case PreDefEllipse
                InputBoxResults = CommonCode.CustomInputBox(PreDefEllipse, My.Resources.EllipseGenerator, New Object() {"D1", 0,
                                                         QuantityType.First,
                                                         "D2", 0,
                                                         QuantityType.First})

                'Generate the equations
                If InputBoxResults IsNot Nothing Then

                    txtPmin.Text = "0"
                    txtPmax.Text = "2 * pi"
                    ' D1 and D2 are full widths along X and Y, so half of each is used as the
                    ' semi-axis; p runs over one full turn with 32 elements.
                    txtXeqn.Text = CStr(InputBoxResults(0) / 2) & "*cos(p)"
                    txtYeqn.Text = CStr(InputBoxResults(1) / 2) & "*sin(p)"
                    txtZeqn.Text = "0"

                    optFollowP.Checked = True
                    txtNumElem.Text = "32"
                End If


            Case PreDefParabola
                InputBoxResults = CommonCode.CustomInputBox(PreDefParabola, My.Resources.Parabola, New Object() {"R1", 0, QuantityType.First,
                                                                                                                    "R2", 0, QuantityType.First,
                                                                                                                    "R3", 0, QuantityType.First,
                                                                                                                    "H", 0, QuantityType.First})

                If InputBoxResults IsNot Nothing Then
                    Dim R1 As Double = InputBoxResults(0)
                    Dim R2 As Double = InputBoxResults(1)
                    Dim R3 As Double = InputBoxResults(2)
                    Dim H As Double = InputBoxResults(3)

                    'y-r1=a(x-p)^2 Canocical Equation
                    'y-r1=ax^2-2pax+ap^2
                    'Solve for the pi's
                    Dim p0 As Double = R1
                    Dim p1 As Double
                    Dim p2 As Double
                    ' p2 and p1 make x a quadratic in p with x(0) = R1, x(H/2) = R2 and x(H) = R3.
                    ' For example, R1=1, R2=2, R3=1 and H=2 give p2 = −1 and p1 = 2, so x = −p² +
                    ' 2p + 1, which is 1, 2 and 1 at p = 0, 1 and 2.
                    p2 = -4 / H ^ 2 * (R2 - (R3 + R1) / 2)
                    p1 = (R3 - R1) / H - p2 * H


                    txtPmin.Text = "0"
                    txtPmax.Text = CStr(H)
                    ' p runs along Y from 0 to H while X follows the quadratic, giving a profile
                    ' in the XY plane.
                    txtXeqn.Text = CStr(p2) & "*p^2 + " & CStr(p1) & "*p + " & CStr(p0)
                    txtYeqn.Text = "p"
                    txtZeqn.Text = "0"

                    optFollowP.Checked = True
                    txtNumElem.Text = "10"
                End If

        End Select

        'Restore UnitControl
        grpGeometry.Controls.Remove(UnitControl)
        UnitControl.Dispose()
        Dim LengthUnit = New UnitClass(QuantityType.First)
        LengthUnit.ChangeUnit(UnitClass.PredefinedSystem(PredefinedSystemType.SI, True))

        UnitControl = LengthUnit.UIEditControl
        grpGeometry.Controls.Add(UnitControl)
        UnitControl.Location = txtUnitsLocation.Location

    End Sub

    ''' <summary>
    ''' One handler serves every formula box. Only the three coordinate equations are checked with p
    ''' as an allowed variable; the range and element count must be plain expressions.
    ''' </summary>
    Private Sub RichTextBox1_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtNumElem.TextChanged, txtXeqn.TextChanged, txtYeqn.TextChanged, txtZeqn.TextChanged, txtPmax.TextChanged, txtPmin.TextChanged
        Dim rb As RichTextBox = DirectCast(sender, RichTextBox)
        If rb.Equals(txtXeqn) Or rb.Equals(txtYeqn) Or rb.Equals(txtZeqn) Then
            CommonUtilities.FormulaErrorHighlight(rb, "p")
        Else
            CommonUtilities.FormulaErrorHighlight(rb)
        End If
    End Sub

    Private Sub frmEquationCurve_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user is turned into a hide, so the form and its entries stay for the
        ' next use; closes for other reasons go ahead.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            cmdClose_Click(Nothing, Nothing)
        End If
    End Sub
    Private Sub cmdClose_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdClose.Click
        Me.Hide()
    End Sub
    ''' <summary>
    ''' The controls are read in a fixed order: the p range first, then the three equations in p,
    ''' then the element count. After that the optional length table is built, and finally the nodes
    ''' and elements are added one node at a time.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdApply.Click
        Dim i As Integer
        Dim ElementNodeNums(2) As Integer
        ' The undo snapshot is taken before any node or element is added, so one undo removes the
        ' whole generated curve.
        CommonCode.Project.SaveForUndo()

        'Calculate number of needed nodes and elements
        Dim Pmin As Double
        Dim Pmax As Double
        Dim ExpressionX As MathExpression
        Dim ExpressionY As MathExpression
        Dim ExpressionZ As MathExpression
        Dim TempP As Double

        Dim NumElements As Integer

        Dim PX As Double
        Dim PY As Double
        Dim PZ As Double

        Dim NumNodes As Integer

        Dim Temp1 As Double
        Dim Temp2 As Double
        Dim Temp3 As Double
        Dim Temp4 As Double
        Dim PrevLength As Double


        ' The limits are evaluated once as constants; they may contain pi, as in the range text
        ' that the arc presets fill in.
        Pmin = (New MathExpression(txtPmin.Text)).Evaluate
        Pmax = (New MathExpression(txtPmax.Text)).Evaluate

        ExpressionX = New MathExpression(txtXeqn.Text, "p")
        ExpressionY = New MathExpression(txtYeqn.Text, "p")
        ExpressionZ = New MathExpression(txtZeqn.Text, "p")

        ' CInt rounds a fractional count to the nearest integer.
        NumElements = CInt((New MathExpression(txtNumElem.Text)).Evaluate)


        'If follows curve length then create an interpolation table
        Dim PLengthTable As InterpolationTable = Nothing, PLengthIncrement As Double = Nothing

        ''PLengthTable contains a list of evenly sepaced Lengths vs p
        ''PLengthIncrement means the increment of Length based on the line elements
        '''The p value written to the node is the corresponding p value from the PLengthTable that corresponds to a Length value equal to the specific node number multiplied by the PLengthIncrement

        If optCurveLength.Checked Then
            'make a table as long as needed to maintain accuracy
            PLengthTable = New InterpolationTable(NumElements * 10 + 1)

            'Load table
            'First create the table
            For i = 0 To PLengthTable.Count - 1
                ' The table samples p evenly from Pmin to Pmax with ten samples per element. For
                ' example, 3 elements give 31 samples at p steps of (Pmax−Pmin)/30.
                TempP = Pmin + (Pmax - Pmin) * i / (PLengthTable.Count - 1)
                PX = ExpressionX.Evaluate(TempP)
                PY = ExpressionY.Evaluate(TempP)
                PZ = ExpressionZ.Evaluate(TempP)

                ' Temp3 holds the running chord length from the first sample, and Temp1, Temp2 and
                ' Temp4 hold the previous sample's x, y and z.
                If i = 0 Then
                    Temp3 = 0
                Else
                    'Lenth from last point
                    Temp3 = PrevLength + Math.Sqrt((PX - Temp1) ^ 2 + (PY - Temp2) ^ 2 + (PZ - Temp4) ^ 2)
                End If
                ' Each pair maps cumulative length to p, so interpolating at a length later
                ' returns the p that lies that far along the curve.
                PLengthTable.AddNextPair(Temp3, TempP)

                PrevLength = Temp3
                Temp1 = PX
                Temp2 = PY
                Temp4 = PZ
            Next

            ' The total chord length is split evenly among the elements; the first node falls at
            ' length 0 and the last at the full length.
            PLengthIncrement = Temp3 / NumElements

        End If

        ' A quadratic element has a middle node, so N elements need 2N+1 nodes instead of N+1.
        If chkQuadratic.Checked Then
            NumNodes = NumElements * 2 + 1
        Else
            NumNodes = NumElements + 1
        End If

        'Write stuff
        For i = 0 To NumNodes - 1
            If chkQuadratic.Checked Then

                ' For quadratic elements each step covers half an element, so node i sits at
                ' length i·increment/2 or at p = Pmin + (Pmax−Pmin)·i/(2N).
                If optCurveLength.Checked Then
                    'Determine corresponding P value for the PLengthTable
                    TempP = PLengthTable.InterpolateLinear(i * PLengthIncrement / 2)
                Else
                    'for quadratic element, the increase in p has to be half
                    TempP = Pmin + (Pmax - Pmin) * i / (NumElements * 2)
                End If
            Else

                If optCurveLength.Checked Then
                    'Determine corresponding P value for the PLengthTable
                    TempP = PLengthTable.InterpolateLinear(i * PLengthIncrement)
                Else
                    ' With Pmin 0, Pmax 1 and 4 elements, the nodes sit at p = 0, 0.25, 0.5, 0.75
                    ' and 1.
                    TempP = Pmin + (Pmax - Pmin) * i / NumElements
                End If
            End If

            ' The node is added at the origin first, and its real coordinates are written below
            ' using NumNodes as the index of the node just added.
            CommonCode.Project.ModelerModel.AddNode(0, 0, 0)
            If chkQuadratic.Checked Then
                ' On each even i after the first, a quadratic element joins the last three nodes,
                ' with the middle one from the odd step before. With 2 elements the nodes are i =
                ' 0 to 4, and elements are made at i = 2 and i = 4.
                If i > 0 And i Mod 2 = 0 Then
                    CommonCode.Project.ModelerModel.AddElement(ShapeType.LINE3, CommonCode.Project.ModelerModel.NumNodes - 2, CommonCode.Project.ModelerModel.NumNodes - 1, CommonCode.Project.ModelerModel.NumNodes)
                End If
            Else
                ' Each new node after the first is joined to the previous node, so the elements
                ' form one open chain with no shared node back to existing geometry.
                If i > 0 Then
                    CommonCode.Project.ModelerModel.AddElement(ShapeType.LINE2, CommonCode.Project.ModelerModel.NumNodes - 1, CommonCode.Project.ModelerModel.NumNodes)
                End If
            End If

            ' The unit is read from UnitControl on each pass, and every coordinate is converted
            ' from it to native units.
            Dim CachedUnit As UnitClass
            CachedUnit = UnitControl.GetUnit()
            Temp1 = ExpressionX.Evaluate(TempP)
            ' A NaN or infinite result is skipped, so that coordinate keeps the value AddNode gave
            ' it.
            If Not CommonUtilities.IsNaNOrInfinity(Temp1) Then CommonCode.Project.ModelerModel.Mesh.X(CommonCode.Project.ModelerModel.NumNodes) = CachedUnit.ConvertToNative(Temp1)
            Temp1 = ExpressionY.Evaluate(TempP)
            If Not CommonUtilities.IsNaNOrInfinity(Temp1) Then CommonCode.Project.ModelerModel.Mesh.Y(CommonCode.Project.ModelerModel.NumNodes) = CachedUnit.ConvertToNative(Temp1)
            Temp1 = ExpressionZ.Evaluate(TempP)
            If Not CommonUtilities.IsNaNOrInfinity(Temp1) Then CommonCode.Project.ModelerModel.Mesh.Z(CommonCode.Project.ModelerModel.NumNodes) = CachedUnit.ConvertToNative(Temp1)
        Next

        'Suggest unit preference
        CommonCode.DefaultUnitSystem.SuggestUnits(UnitControl)
        'Update all windows, as units might have changed
        CommonCode.WindowView.RefreshAll(False, True, Nothing, True)
    End Sub
End Class
