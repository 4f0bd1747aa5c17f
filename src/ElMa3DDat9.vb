' Merges two finite-element structure data files, a base file and an added file, into one model
' held in the shared ElMa3DCom state, and previews both structures in two picture boxes. ElMa3DCom
' holds only one structure at a time. Button1_Click therefore reads the base file and snapshots it
' with DataStore1, then reads the added file and snapshots it with DataStore2. It then runs
' NewData2 (optional), ReNumPoint, Assemble and DfilePrep in that order, and each step relies on
' arrays the previous one built. Button5_Click reads both files twice to find a common size and
' scale, then Picture1Draw and Picture2Draw reload each file and draw it through DrawExecute and
' SurfaceDrawC1. The merged model keeps the base file's title, boundary, flux and electrode data.
Option Explicit On
Public Class ElMa3DDat9
    ''' <summary>
    ''' Title1, KindBound1 and Cycle1 hold the base file's values so DfilePrep can restore them
    ''' after the added file has been read.
    ''' </summary>
    Dim Title1 As String
    ''' <summary>
    ''' KindAssem3 is 0 when the structures are joined by coincident coordinates alone, and 1 when
    ''' the user names a joint node in each structure (KP3base in the base, KP3add in the added
    ''' one); the radio buttons switch it.
    ''' </summary>
    Dim KindAssem3, KindBound1, KP3add, KP3base As Integer
    ''' <summary>
    ''' Counts ending in 1 describe the base snapshot from DataStore1 and counts ending in 2 the
    ''' added snapshot from DataStore2; later steps use them as loop bounds after the shared counts
    ''' have been overwritten.
    ''' </summary>
    Dim NboundP1, NboundS1, Nelem1, Nelem2 As Integer
    Dim Nflux1, NMdiv1m, NMdiv2m, Nmat1, Nmat2 As Integer
    Dim Npoint1, Npoint2, NelecP1 As Integer
    ''' <summary>
    ''' Rlenmaxb is the common model size found by Button5_Click; every DrawExecute call writes it
    ''' back to Rlenmax, so both pictures use the same size.
    ''' </summary>
    Dim Cycle1, Rlenmaxb As Single

    ''' <summary>
    ''' Base boundary arrays have 1-based rows, and columns 1..4 hold up to kd2 direction entries
    ''' per row.
    ''' </summary>
    Dim JdirectP1(,) As Integer
    Dim JdirectS1(,) As Integer
    Dim JNdirectP1(,) As Integer
    Dim JNdirectS1(,) As Integer
    Dim KelecP1() As Integer
    Dim KindJdef1() As Integer
    Dim KindJdef2() As Integer
    Dim KsurfFlux1(,) As Integer
    Dim NMdiv1() As Integer
    Dim NMdiv2() As Integer
    Dim NNelem1(,) As Integer
    Dim NNelem2(,) As Integer
    Dim NumMat1() As Integer
    Dim NumMat2() As Integer
    ''' <summary>
    ''' NumPoint2(k) is the merged node number ReNumPoint gives added node k; index 0 is never
    ''' written and stays 0.
    ''' </summary>
    Dim NumPoint2() As Integer
    Dim NrestP1() As Integer
    Dim NrestS1(,) As Integer

    ''' <summary>
    ''' B and mu tables per material have columns 0..NMdiv and are filled only when KindField is 1
    ''' or 2.
    ''' </summary>
    Dim BMat1(,) As Single
    Dim BMat2(,) As Single
    Dim DataMat1(,) As Single
    Dim DataMat2(,) As Single
    Dim Pnorm1() As Single
    Dim QelecP1() As Single
    Dim Rmyu1(,) As Single
    Dim Rmyu2(,) As Single
    Dim VdirectP1(,) As Single
    Dim VdirectS1(,) As Single
    Dim Xdata1(), Ydata1(), Zdata1() As Single
    Dim Xdata2(), Ydata2(), Zdata2() As Single

    ''' <summary>
    ''' Builds the merged element and material tables in ElMa3DCom from the two snapshots. An added
    ''' material equal to a stored one reuses that number, otherwise it is appended, and n2 maps
    ''' added material numbers to merged ones. Example: base has materials 1..2 and added has 1..3,
    ''' where added 1 equals base 2 and the others match nothing; then n2 = (2, 3, 4) and Nmat ends
    ''' at 4. Element nodes are renumbered through NumPoint2, so ReNumPoint must run first.
    ''' </summary>
    Private Sub Assemble()
        Dim ik, j, k1, k2, l1, l2 As Integer
        Dim kdif As Integer
        Dim n1 As Integer
        Dim n2(), n21 As Integer
        Dim En1 As Single
        Dim prop() As Single

        ElMa3DCom.Nelem = Nelem1 + Nelem2
        ElMa3DCom.Nmat = Nmat1 + Nmat2
        ' Arrays are sized for the case where no material is shared (Nmat1 + Nmat2); Nmat is reset
        ' below and grows only as materials are appended.
        ReDim ElMa3DCom.NNelem(ElMa3DCom.Nelem, 20), ElMa3DCom.NumMat(ElMa3DCom.Nelem), ElMa3DCom.DataMat(ElMa3DCom.Nmat, ElMa3DCom.Mprop), prop(ElMa3DCom.Mprop)
        ReDim ElMa3DCom.NMdiv(ElMa3DCom.Nmat), ElMa3DCom.KindJdef(ElMa3DCom.Nmat)
        ReDim n2(Nmat2)

        ' The curve tables use the larger of the two division counts as their column bound, so
        ' both sets of tables fit.
        If ElMa3DCom.KindField = 1 Or ElMa3DCom.KindField = 2 Then
            If NMdiv1m >= NMdiv2m Then
                ElMa3DCom.NMdivMax = NMdiv1m
            Else
                ElMa3DCom.NMdivMax = NMdiv2m
            End If
            ReDim ElMa3DCom.Rmyu(ElMa3DCom.Nmat, ElMa3DCom.NMdivMax), ElMa3DCom.BMat(ElMa3DCom.Nmat, ElMa3DCom.NMdivMax)
        End If
        ' Base elements keep their numbers 1..Nelem1 and their node numbers, since ReNumPoint
        ' leaves base nodes unchanged.
        For k1 = 1 To Nelem1
            ElMa3DCom.NumMat(k1) = NumMat1(k1)
            For l1 = 1 To 20
                ElMa3DCom.NNelem(k1, l1) = NNelem1(k1, l1)
            Next l1
        Next k1
        For k1 = 1 To Nmat1
            For l1 = 1 To ElMa3DCom.Mprop
                ElMa3DCom.DataMat(k1, l1) = DataMat1(k1, l1)
            Next l1
            ElMa3DCom.KindJdef(k1) = KindJdef1(k1)
        Next k1
        If ElMa3DCom.KindField = 1 Or ElMa3DCom.KindField = 2 Then
            ' Whole rows 0..NMdiv1m are copied, including columns beyond a material's own NMdiv.
            For k1 = 1 To Nmat1
                ElMa3DCom.NMdiv(k1) = NMdiv1(k1)
                For l1 = 0 To NMdiv1m
                    ElMa3DCom.Rmyu(k1, l1) = Rmyu1(k1, l1)
                    ElMa3DCom.BMat(k1, l1) = BMat1(k1, l1)
                Next l1
            Next k1
        End If
        ElMa3DCom.Nmat = Nmat1     ' ベース材料の数を初期値とする。
        For k2 = 1 To Nmat2    ' 材料特性
            ' Each added material is compared with every material stored so far, including ones
            ' appended for earlier added materials, so two equal added materials also end up
            ' sharing one number.
            For k1 = 1 To ElMa3DCom.Nmat
                kdif = 0
                ' With KindField 1 the property rows are not compared; only the curve tables below
                ' decide the match.
                If ElMa3DCom.KindField <> 1 Then
                    For l1 = 1 To ElMa3DCom.Mprop
                        If DataMat2(k2, l1) <> ElMa3DCom.DataMat(k1, l1) Then
                            kdif = 1
                            Exit For
                        End If
                    Next l1
                End If
                ' Curves match only when the division counts agree and every B and mu value in
                ' 0..NMdiv is exactly equal, since Single values are compared with no tolerance.
                If kdif = 0 And (ElMa3DCom.KindField = 1 Or ElMa3DCom.KindField = 2) Then
                    If NMdiv2(k2) <> ElMa3DCom.NMdiv(k1) Then
                        kdif = 1
                    Else
                        For l1 = 0 To NMdiv2(k2)
                            If BMat2(k2, l1) <> ElMa3DCom.BMat(k1, l1) Then
                                kdif = 1
                            ElseIf Rmyu2(k2, l1) <> ElMa3DCom.Rmyu(k1, l1) Then
                                kdif = 1
                            End If
                            If kdif > 0 Then
                                Exit For
                            End If
                        Next l1
                    End If
                End If
                ' For KindField 2 or above, KindJdef must also agree.
                If kdif = 0 And ElMa3DCom.KindField > 1 Then
                    If KindJdef2(k2) <> ElMa3DCom.KindJdef(k1) Then kdif = 1
                End If
                If kdif = 0 Then
                    ik = k1
                    Exit For
                Else
                    ' kdif is cleared after every mismatch except the one with the last candidate.
                    ' After the loop, kdif > 0 therefore means no stored material matched, while a
                    ' match leaves with ik set and kdif 0.
                    If k1 < ElMa3DCom.Nmat Then
                        kdif = 0
                    End If
                End If
            Next k1
            ' The appended material takes the next free number, and all of its property, curve and
            ' KindJdef data is copied into that row.
            If kdif > 0 Then
                ElMa3DCom.Nmat = ElMa3DCom.Nmat + 1
                For l1 = 1 To ElMa3DCom.Mprop
                    ElMa3DCom.DataMat(ElMa3DCom.Nmat, l1) = DataMat2(k2, l1)
                Next l1
                If ElMa3DCom.KindField = 1 Or ElMa3DCom.KindField = 2 Then
                    ElMa3DCom.NMdiv(ElMa3DCom.Nmat) = NMdiv2(k2)
                    For l1 = 0 To NMdiv2m
                        ElMa3DCom.BMat(ElMa3DCom.Nmat, l1) = BMat2(k2, l1)
                        ElMa3DCom.Rmyu(ElMa3DCom.Nmat, l1) = Rmyu2(k2, l1)
                    Next l1
                End If
                If ElMa3DCom.KindField > 1 Then
                    ElMa3DCom.KindJdef(ElMa3DCom.Nmat) = KindJdef2(k2)
                End If
                ik = ElMa3DCom.Nmat
            End If
            ' ik is either the matching material or the one just appended.
            n2(k2) = ik
        Next k2

        ' Added elements are numbered after the base ones, so added element k becomes element
        ' Nelem1 + k.
        ElMa3DCom.Nelem = Nelem1   ' 要素特性のセット
        For k2 = 1 To Nelem2
            ElMa3DCom.Nelem = ElMa3DCom.Nelem + 1
            ' The material number goes through n2 and each of the 20 node slots goes through
            ' NumPoint2. A slot holding 0 maps to NumPoint2(0), which is 0, so empty slots stay
            ' empty.
            ElMa3DCom.NumMat(ElMa3DCom.Nelem) = n2(NumMat2(k2))
            For l1 = 1 To 20
                ElMa3DCom.NNelem(ElMa3DCom.Nelem, l1) = NumPoint2(NNelem2(k2, l1))
            Next l1
        Next k2

    End Sub

    ''' <summary>
    ''' Snapshots the base structure from ElMa3DCom into the fields ending in 1, because reading the
    ''' added file into ElMa3DCom overwrites it. Besides mesh and materials it keeps the boundary,
    ''' flux and electrode arrays and the title, which DfilePrep later writes back.
    ''' </summary>
    Private Sub DataStore1()
        Dim kd2, k1, l1, n1 As Integer

        ReDim NNelem1(ElMa3DCom.Nelem, 20), NumMat1(ElMa3DCom.Nelem)
        ReDim Xdata1(ElMa3DCom.Npoint), Ydata1(ElMa3DCom.Npoint), Zdata1(ElMa3DCom.Npoint)
        ReDim NMdiv1(ElMa3DCom.Nmat), DataMat1(ElMa3DCom.Nmat, ElMa3DCom.Mprop)
        ReDim KindJdef1(ElMa3DCom.Nmat)
        ReDim NrestP1(ElMa3DCom.NboundP), NrestS1(ElMa3DCom.NboundS, 2), JdirectP1(ElMa3DCom.NboundP, 4), VdirectP1(ElMa3DCom.NboundP, 4), JdirectS1(ElMa3DCom.NboundS, 4), VdirectS1(ElMa3DCom.NboundS, 4)
        ReDim KsurfFlux1(ElMa3DCom.Nflux, 2), Pnorm1(ElMa3DCom.Nflux)
        ReDim KelecP1(ElMa3DCom.NelecP), QelecP1(ElMa3DCom.NelecP)

        ' kd2 is the number of direction columns copied per boundary row: Ndim when KindField is
        ' below 3, otherwise all 4.
        If ElMa3DCom.KindField < 3 Then
            kd2 = ElMa3DCom.Ndim
        Else
            kd2 = 4
        End If
        Title1 = ElMa3DCom.Title
        KindBound1 = ElMa3DCom.KindBound
        Cycle1 = ElMa3DCom.Cycle
        For k1 = 1 To ElMa3DCom.Nelem
            NumMat1(k1) = ElMa3DCom.NumMat(k1)
            For l1 = 1 To 20
                NNelem1(k1, l1) = ElMa3DCom.NNelem(k1, l1)
            Next l1
        Next k1
        For n1 = 1 To ElMa3DCom.Npoint
            Xdata1(n1) = ElMa3DCom.Xdata(n1)
            Ydata1(n1) = ElMa3DCom.Ydata(n1)
            Zdata1(n1) = ElMa3DCom.Zdata(n1)
        Next n1
        For k1 = 1 To ElMa3DCom.Nmat
            For l1 = 1 To ElMa3DCom.Mprop
                DataMat1(k1, l1) = ElMa3DCom.DataMat(k1, l1)
            Next l1
        Next k1

        If ElMa3DCom.KindField = 1 Or ElMa3DCom.KindField = 2 Then
            ' NMdiv1m records the column bound used to size Rmyu1 and BMat1, which Assemble uses
            ' when copying whole rows.
            NMdiv1m = ElMa3DCom.NMdivMax
            ReDim Rmyu1(ElMa3DCom.Nmat, ElMa3DCom.NMdivMax), BMat1(ElMa3DCom.Nmat, ElMa3DCom.NMdivMax)
            For k1 = 1 To ElMa3DCom.Nmat
                NMdiv1(k1) = ElMa3DCom.NMdiv(k1)
                For l1 = 0 To ElMa3DCom.NMdiv(k1)
                    Rmyu1(k1, l1) = ElMa3DCom.Rmyu(k1, l1)
                    BMat1(k1, l1) = ElMa3DCom.BMat(k1, l1)
                Next l1
            Next k1
        End If
        If ElMa3DCom.KindField > 1 Then
            For k1 = 1 To ElMa3DCom.Nmat
                KindJdef1(k1) = ElMa3DCom.KindJdef(k1)
            Next k1
        End If
        If ElMa3DCom.NboundP > 0 Then
            For k1 = 1 To ElMa3DCom.NboundP
                NrestP1(k1) = ElMa3DCom.NrestP(k1)
                For l1 = 1 To kd2
                    JdirectP1(k1, l1) = ElMa3DCom.JdirectP(k1, l1)
                    VdirectP1(k1, l1) = ElMa3DCom.VdirectP(k1, l1)
                Next l1
            Next k1
        End If
        If ElMa3DCom.NboundS > 0 Then
            For k1 = 1 To ElMa3DCom.NboundS
                NrestS1(k1, 1) = ElMa3DCom.NrestS(k1, 1)
                NrestS1(k1, 2) = ElMa3DCom.NrestS(k1, 2)
                For l1 = 1 To kd2
                    JdirectS1(k1, l1) = ElMa3DCom.JdirectS(k1, l1)
                    VdirectS1(k1, l1) = ElMa3DCom.VdirectS(k1, l1)
                Next l1
            Next k1
        End If
        If ElMa3DCom.Nflux > 0 Then
            For k1 = 1 To ElMa3DCom.Nflux
                KsurfFlux1(k1, 1) = ElMa3DCom.KsurfFlux(k1, 1)
                KsurfFlux1(k1, 2) = ElMa3DCom.KsurfFlux(k1, 2)
                Pnorm1(k1) = ElMa3DCom.Pnorm(k1)
            Next k1
        End If
        If ElMa3DCom.NelecP > 0 Then
            For k1 = 1 To ElMa3DCom.NelecP
                KelecP1(k1) = ElMa3DCom.KelecP(k1)
                QelecP1(k1) = ElMa3DCom.QelecP(k1)
            Next k1
        End If

        ' The counts are stored last; ReNumPoint, Assemble and DfilePrep read them after the
        ' shared counts have changed.
        Nelem1 = ElMa3DCom.Nelem
        Npoint1 = ElMa3DCom.Npoint
        Nmat1 = ElMa3DCom.Nmat
        NboundP1 = ElMa3DCom.NboundP
        NboundS1 = ElMa3DCom.NboundS
        Nflux1 = ElMa3DCom.Nflux
        NelecP1 = ElMa3DCom.NelecP

    End Sub

    ''' <summary>
    ''' Snapshots the added structure into the fields ending in 2. Only mesh, material and curve
    ''' data are kept, so the merged model carries no boundary, flux or electrode data from the
    ''' added file.
    ''' </summary>
    Private Sub DataStore2()
        Dim kd2, k1, l1, n1 As Integer

        ReDim NNelem2(ElMa3DCom.Nelem, 20), NumMat2(ElMa3DCom.Nelem)
        ReDim Xdata2(ElMa3DCom.Npoint), Ydata2(ElMa3DCom.Npoint), Zdata2(ElMa3DCom.Npoint)
        ReDim NMdiv2(ElMa3DCom.Nmat), DataMat2(ElMa3DCom.Nmat, ElMa3DCom.Mprop)
        ReDim KindJdef2(ElMa3DCom.Nmat)


        For k1 = 1 To ElMa3DCom.Nelem
            NumMat2(k1) = ElMa3DCom.NumMat(k1)
            For l1 = 1 To 20
                NNelem2(k1, l1) = ElMa3DCom.NNelem(k1, l1)
            Next l1
        Next k1
        For n1 = 1 To ElMa3DCom.Npoint
            Xdata2(n1) = ElMa3DCom.Xdata(n1)
            Ydata2(n1) = ElMa3DCom.Ydata(n1)
            Zdata2(n1) = ElMa3DCom.Zdata(n1)
        Next n1
        ' Material rows start at 0 here, so row 0 of DataMat is copied too.
        For k1 = 0 To ElMa3DCom.Nmat
            For l1 = 1 To ElMa3DCom.Mprop
                DataMat2(k1, l1) = ElMa3DCom.DataMat(k1, l1)
            Next l1
        Next k1

        If ElMa3DCom.KindField = 1 Or ElMa3DCom.KindField = 2 Then
            NMdiv2m = ElMa3DCom.NMdivMax
            ReDim Rmyu2(ElMa3DCom.Nmat, ElMa3DCom.NMdivMax), BMat2(ElMa3DCom.Nmat, ElMa3DCom.NMdivMax)
            For k1 = 1 To ElMa3DCom.Nmat
                NMdiv2(k1) = ElMa3DCom.NMdiv(k1)
                For l1 = 0 To ElMa3DCom.NMdiv(k1)
                    Rmyu2(k1, l1) = ElMa3DCom.Rmyu(k1, l1)
                    BMat2(k1, l1) = ElMa3DCom.BMat(k1, l1)
                Next l1
            Next k1
        End If
        If ElMa3DCom.KindField > 1 Then
            For k1 = 1 To ElMa3DCom.Nmat
                KindJdef2(k1) = ElMa3DCom.KindJdef(k1)
            Next k1
        End If

        Nelem2 = ElMa3DCom.Nelem
        Npoint2 = ElMa3DCom.Npoint
        Nmat2 = ElMa3DCom.Nmat

    End Sub

    ''' <summary>
    ''' Writes the base title, settings, boundary, flux and electrode data back into ElMa3DCom after
    ''' Assemble has filled the merged mesh. Base node numbers 1..Npoint1 refer to the same nodes in
    ''' the merged model, because ReNumPoint copies base nodes first and in order.
    ''' </summary>
    Private Sub DfilePrep()
        Dim kd2, k1, l1 As Integer

        ' kd2 is worked out as in DataStore1, from the current shared KindField, which
        ' Button1_Click has checked equals the base value.
        If ElMa3DCom.KindField < 3 Then
            kd2 = ElMa3DCom.Ndim
        Else
            kd2 = 4
        End If
        ElMa3DCom.Title = Title1
        ElMa3DCom.KindBound = KindBound1
        ElMa3DCom.Cycle = Cycle1
        ElMa3DCom.NboundP = NboundP1
        ElMa3DCom.NboundS = NboundS1
        ElMa3DCom.Nflux = Nflux1
        ElMa3DCom.NelecP = NelecP1
        ' Ngaus is fixed at 3 whatever either file held.
        ElMa3DCom.Ngaus = 3

        ' The arrays are recreated at the base sizes before being filled, so nothing the added
        ' file's read left in them remains.
        ReDim ElMa3DCom.NrestP(ElMa3DCom.NboundP), ElMa3DCom.NrestS(ElMa3DCom.NboundS, 2), ElMa3DCom.JdirectP(ElMa3DCom.NboundP, 4), ElMa3DCom.VdirectP(ElMa3DCom.NboundP, 4), ElMa3DCom.JdirectS(ElMa3DCom.NboundS, 4), ElMa3DCom.VdirectS(ElMa3DCom.NboundS, 4)
        ReDim ElMa3DCom.KsurfFlux(ElMa3DCom.Nflux, 2), ElMa3DCom.Pnorm(ElMa3DCom.Nflux)
        ReDim ElMa3DCom.KelecP(ElMa3DCom.NelecP), ElMa3DCom.QelecP(ElMa3DCom.NelecP)

        If ElMa3DCom.NboundP > 0 Then
            For k1 = 1 To ElMa3DCom.NboundP
                ElMa3DCom.NrestP(k1) = NrestP1(k1)
                For l1 = 1 To kd2
                    ElMa3DCom.JdirectP(k1, l1) = JdirectP1(k1, l1)
                    ElMa3DCom.VdirectP(k1, l1) = VdirectP1(k1, l1)
                Next l1
            Next k1
        End If
        If ElMa3DCom.NboundS > 0 Then
            For k1 = 1 To ElMa3DCom.NboundS
                ElMa3DCom.NrestS(k1, 1) = NrestS1(k1, 1)
                ElMa3DCom.NrestS(k1, 2) = NrestS1(k1, 2)
                For l1 = 1 To kd2
                    ElMa3DCom.JdirectS(k1, l1) = JdirectS1(k1, l1)
                    ElMa3DCom.VdirectS(k1, l1) = VdirectS1(k1, l1)
                Next l1
            Next k1
        End If
        If ElMa3DCom.Nflux > 0 Then
            For k1 = 1 To ElMa3DCom.Nflux
                ElMa3DCom.KsurfFlux(k1, 1) = KsurfFlux1(k1, 1)
                ElMa3DCom.KsurfFlux(k1, 2) = KsurfFlux1(k1, 2)
                ElMa3DCom.Pnorm(k1) = Pnorm1(k1)
            Next k1
        End If
        If ElMa3DCom.NelecP > 0 Then
            For k1 = 1 To ElMa3DCom.NelecP
                ElMa3DCom.KelecP(k1) = KelecP1(k1)
                ElMa3DCom.QelecP(k1) = QelecP1(k1)
            Next k1
        End If

    End Sub

    ''' <summary>
    ''' Projects the structure currently in ElMa3DCom and draws it on gr, marking node n1 (0 means
    ''' no marker). It relies on state left by Button5_Click: Rlenmaxb for size, CenterPos for the
    ''' model origin and the scale set by DrawScale. It therefore gives the common-scale view only
    ''' when called after that handler's two passes.
    ''' </summary>
    Private Sub DrawExecute(ByVal n1 As Integer, ByRef gr As System.Drawing.Graphics)
        ReDim ElMa3DCom.KSelem(ElMa3DCom.Nelem, 6)
        Dim distx, FontHeight, Hfactb, Rlenmodelb, XAcenter, Yacenter, ZAcenter As Single
        Dim k As Integer

        ' The font and brush are only used for the title and are disposed right after it is drawn.
        Dim fn As New System.Drawing.Font("ＭＳ ゴシック", 8)
        Dim bs As System.Drawing.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        Dim DpiXr, DpiYr, dcx As Single
        DpiXr = gr.DpiX
        DpiYr = gr.DpiY
        distx = ElMa3DCom.Xupper
        dcx = ElMa3DCom.Xlower
        distx = ElMa3DCom.Yupper
        dcx = ElMa3DCom.Ylower

        ' A missing label size defaults to 8, which gives KnumSb = 8 * 1.2 + 0.5 = 10.1.
        If ElMa3DCom.KnumSize < 1 Then ElMa3DCom.KnumSize = 8
        ElMa3DCom.KnumSb = ElMa3DCom.KnumSize * 1.2 + 0.5

        ElMa3DCom.Elem3DPrep()

        ' These are the same viewing constants as Button5_Click's second pass, so the projection
        ' matches the extents DrawScale was given: eye height 2 * Rlenmax, model distance 3 *
        ' Rlenmax and ZRotate 30.
        ElMa3DCom.DistFactor = 3
        ElMa3DCom.HFactor = 2
        ElMa3DCom.ZRotate = 30

        ElMa3DCom.Rlenmax = Rlenmaxb
        ' Nodes are shifted so CenterPos moves to the origin before TmatrixCalD and ModelTrans
        ' rotate them.
        For k = 1 To ElMa3DCom.Npoint
            ElMa3DCom.Xmodel(k) = ElMa3DCom.Xdata(k) - ElMa3DCom.CenterPos(1)
            ElMa3DCom.Ymodel(k) = ElMa3DCom.Ydata(k) - ElMa3DCom.CenterPos(2)
            ElMa3DCom.Zmodel(k) = ElMa3DCom.Zdata(k) - ElMa3DCom.CenterPos(3)
        Next k

        ElMa3DCom.Eyeh = ElMa3DCom.Rlenmax * ElMa3DCom.HFactor      '-------- 視点の高さ -------
        ElMa3DCom.TmatrixCalD(0.0#, 0.0#, ElMa3DCom.ZRotate, ElMa3DCom.TransMat)
        ElMa3DCom.ModelTrans(ElMa3DCom.Npoint, ElMa3DCom.Xmodel, ElMa3DCom.Ymodel, ElMa3DCom.Zmodel)   '-　平行移動回転　')
        Application.DoEvents()             ' １部省略をもとに戻す。'
        ElMa3DCom.Rlenmodel = ElMa3DCom.Rlenmax * ElMa3DCom.DistFactor               '-------- ３次元ﾃﾞｰﾀ用係数の設定 -

        ElMa3DCom.CoordiChange(ElMa3DCom.Rlenmodel)
        Application.DoEvents()             ' 1部省略をもとに戻す。'

        ' The default view plane distance is 0.8 * Rlenmax; for example, Rlenmax 50 gives 40.
        Hfactb = 0.8 * ElMa3DCom.Rlenmax            '-------- デフォルトによる視野面の計算 -----'
        ElMa3DCom.PerspecCalc(ElMa3DCom.KE1, ElMa3DCom.KE2, Hfactb, ElMa3DCom.Xview, ElMa3DCom.Yview, ElMa3DCom.Zview, ElMa3DCom.Xscreen, ElMa3DCom.Yscreen)
        Application.DoEvents()             ' 1部省略をもとに戻す。'

        ElMa3DCom.InnerCheck2(ElMa3DCom.KE1, ElMa3DCom.KE2)     '-------- ４面要素で内部面図の除去 -----'
        Application.DoEvents()             ' 1部省略をもとに戻す。'
        ' Faces are removed and sorted only when KrearTreat > 0; otherwise SurfaceDrawC1 uses the
        ' order the earlier steps left.
        If ElMa3DCom.KrearTreat > 0 Then       '----------- 裏面の除去と手前面分割の判定 -
            ElMa3DCom.EyeCheck(ElMa3DCom.KE1, ElMa3DCom.KE2)
            '$－－－－ 面の配列と網面属性の定義 －－－－－－－－－$
            ElMa3DCom.SurfSort(ElMa3DCom.KE1, ElMa3DCom.KE2)
            Application.DoEvents()             ' 1部省略をもとに戻す。'
        End If
        ' The title is drawn at the top left, 4 pixels in from each edge.
        gr.DrawString(ElMa3DCom.Title, fn, bs, 4, 4)
        fn.Dispose() : bs.Dispose()
        SurfaceDrawC1(gr, ElMa3DCom.KE1, ElMa3DCom.KE2, 1, n1)

        Application.DoEvents()  '1部省略をもとに戻す'
    End Sub

    ''' <summary>
    ''' Moves every added node by the vector from added joint KP3add to base joint KP3base, so the
    ''' two joints coincide and ReNumPoint merges them. Example: base joint (10, 0, 5) and added
    ''' joint (2, 0, 0) give a shift of (8, 0, 5), which moves the added joint to (10, 0, 5).
    ''' Button1_Click checks both numbers are in range before calling.
    ''' </summary>
    Private Sub NewData2()
        Dim Xbase, Xadd, Yadd, Ybase, Zadd, Zbase As Single
        Dim i, k1, k2 As Integer
        Xbase = Xdata1(KP3base)
        Ybase = Ydata1(KP3base)
        Zbase = Zdata1(KP3base)
        Xadd = Xdata2(KP3add)
        Yadd = Ydata2(KP3add)
        Zadd = Zdata2(KP3add)
        For i = 1 To Npoint2
            Xdata2(i) = Xdata2(i) + (Xbase - Xadd)
            Ydata2(i) = Ydata2(i) + (Ybase - Yadd)
            Zdata2(i) = Zdata2(i) + (Zbase - Zadd)
        Next

    End Sub

    ''' <summary>
    ''' Reloads the base file into ElMa3DCom, since Button5_Click leaves the added file there, and
    ''' draws it in PictureBox1. The joint is marked only in joint mode; otherwise n1 stays 0 and no
    ''' marker is drawn.
    ''' </summary>
    Private Sub Picture1Draw()

        Dim KP3disp, n1 As Integer
        Dim ierr As Integer
        Dim b As System.Exception
        Dim gr As System.Drawing.Graphics

        If System.IO.File.Exists(ElMa3DCom.Fm) = True Then              '　ベースファイルのデータ入力'
            ierr = 0
            Try
                ElMa3DCom.DfileInputU(ElMa3DCom.Fm)
            Catch b
                ierr = -1
            End Try
            If ierr < 0 Then
                MsgBox("ベース構造ファイルを読み込めません！", , "ファイルエラー")   'EndAction'
                Exit Sub
            Else
                If KindAssem3 > 0 Then          ' 結合点の指定'
                    n1 = KP3base
                    ' The joint number is checked against the node count of the file just read.
                    If n1 < 1 Or n1 > ElMa3DCom.Npoint Then
                        MsgBox("結合点の節点番号にエラーがあります！", , "結合点設定エラー")
                        Exit Sub
                    End If
                End If
                Application.DoEvents()
                ' Made here, where it is used, so that the exits above leave nothing undisposed.
                gr = PictureBox1.CreateGraphics       ' Graphicｵﾌﾞｼﾞｪｸﾄの生成'
                gr.Clear(System.Drawing.Color.White)        ' worlの再作画'
                DrawExecute(n1, gr)       ' 座標変換と可視面の表示'
                gr.Dispose()
            End If
        Else
            MsgBox("ベースファイルが開けません！", , "オープンエラー")
            Exit Sub

        End If
    End Sub

    ''' <summary>
    ''' Does the same as Picture1Draw for the added file, drawing in PictureBox2 and marking KP3add.
    ''' </summary>
    Private Sub Picture2Draw()

        Dim KP3disp, n1 As Integer
        Dim ierr As Integer
        Dim b As System.Exception
        Dim gr As System.Drawing.Graphics

        If System.IO.File.Exists(ElMa3DCom.Fadd) = True Then              '　追加ファイルのデータ入力'
            ierr = 0
            Try
                ElMa3DCom.DfileInputU(ElMa3DCom.Fadd)
            Catch b
                ierr = -1
            End Try
            If ierr < 0 Then
                MsgBox("追加構造ファイルを読み込めません！", , "ファイルエラー")   'EndAction'
                Exit Sub
            Else
                If KindAssem3 > 0 Then          ' 結合点の指定'
                    n1 = KP3add
                    If n1 < 1 Or n1 > ElMa3DCom.Npoint Then
                        MsgBox("結合点の節点番号にエラーがあります！", , "結合点設定エラー")
                        Exit Sub
                    End If
                End If
                Application.DoEvents()
                ' Made here, where it is used, so that the exits above leave nothing undisposed.
                gr = PictureBox2.CreateGraphics       ' Graphicｵﾌﾞｼﾞｪｸﾄの生成'
                gr.Clear(System.Drawing.Color.White)        ' worlの再作画'
                DrawExecute(n1, gr)       ' 座標変換と可視面の表示'
                gr.Dispose()
            End If
        Else
            MsgBox("追加ファイルが開けません！", , "オープンエラー")
            Exit Sub

        End If
    End Sub

    ''' <summary>
    ''' Builds the merged node list. Base nodes keep numbers 1..Npoint1, and each added node either
    ''' reuses the first base node within distmin on all three axes or is appended after the nodes
    ''' so far. NumPoint2 records the result for Assemble.
    ''' </summary>
    Private Sub ReNumPoint(ByVal rlenb As Single)
        Dim k0, k1, k11, Nkase As Integer
        Dim distx, disty, distz, distmin As Single
        Dim xb, yb, zb As Single

        ' The tolerance is a tenth of rlenb on each axis. With rlenb 5, distmin is 0.5, so an
        ' added node at (10.3, 0, 0) merges with a base node at (10, 0, 0), while one at (10.6, 0,
        ' 0) is appended.
        distmin = rlenb * 0.1
        ElMa3DCom.Npoint = Npoint1 + Npoint2

        ' The coordinate arrays are sized for the case where no node merges; Npoint is reset to
        ' Npoint1 below and grows only as nodes are appended.
        ReDim NumPoint2(Npoint2), ElMa3DCom.Xdata(ElMa3DCom.Npoint), ElMa3DCom.Ydata(ElMa3DCom.Npoint), ElMa3DCom.Zdata(ElMa3DCom.Npoint)

        For k0 = 1 To Npoint1
            ElMa3DCom.Xdata(k0) = Xdata1(k0)
            ElMa3DCom.Ydata(k0) = Ydata1(k0)
            ElMa3DCom.Zdata(k0) = Zdata1(k0)
        Next k0
        ElMa3DCom.Npoint = Npoint1
        For k0 = 1 To Npoint2
            xb = Xdata2(k0)
            yb = Ydata2(k0)
            zb = Zdata2(k0)
            Nkase = 0
            ' Only base nodes are searched, so added nodes are never merged with one another even
            ' when they coincide.
            For k1 = 1 To Npoint1
                distx = Math.Abs(xb - ElMa3DCom.Xdata(k1))
                disty = Math.Abs(yb - ElMa3DCom.Ydata(k1))
                distz = Math.Abs(zb - ElMa3DCom.Zdata(k1))
                If distx < distmin And disty < distmin And distz < distmin Then
                    k11 = k1
                    Nkase = 1
                    Exit For
                End If
            Next k1
            If Nkase = 0 Then
                ElMa3DCom.Npoint = ElMa3DCom.Npoint + 1
                ElMa3DCom.Xdata(ElMa3DCom.Npoint) = xb
                ElMa3DCom.Ydata(ElMa3DCom.Npoint) = yb
                ElMa3DCom.Zdata(ElMa3DCom.Npoint) = zb
                k11 = ElMa3DCom.Npoint
            End If
            NumPoint2(k0) = k11
        Next k0

    End Sub

    ''' <summary>
    ''' Fills each surface in the order KEorder and KSorder give (entry k gives an element and its
    ''' surface number), using eight screen points per surface colored by material, then rings the
    ''' joint node. kind is passed on to PaintExe unchanged.
    ''' </summary>
    Private Sub SurfaceDrawC1(ByRef gr As System.Drawing.Graphics, ByVal k1 As Integer, ByVal k2 As Integer, ByVal kind As Integer, ByVal n1 As Integer)
        Dim kmat, kinde, k, k11, kstart, kdraw, kspoint As Integer
        Dim xb, yb, XAcenter, Yacenter, ZAcenter As Single

        For k = 1 To ElMa3DCom.NSdraw
            kdraw = ElMa3DCom.KEorder(k)
            k11 = ElMa3DCom.KSorder(k)
            ElMa3DCom.SurfaceSet(kdraw, k11, ElMa3DCom.KsurfPoint)
            kspoint = 1
            ' SurfaceSet lists the surface's 8 node numbers in KsurfPoint. Each node's projected
            ' Xscreen/Yscreen point goes through XYCalc, and the result is stored in Xdraw/Ydraw
            ' 1..8.
            Do
                k11 = ElMa3DCom.KsurfPoint(kspoint)
                xb = ElMa3DCom.Xscreen(k11)
                yb = ElMa3DCom.Yscreen(k11)
                ElMa3DCom.XYCalc(xb, yb)
                ElMa3DCom.Xdraw(kspoint) = xb
                ElMa3DCom.Ydraw(kspoint) = yb
                kspoint = kspoint + 1
            Loop Until kspoint > 8
            ' Colors repeat every 7 materials: material 1 is White, 2 LightBlue, 7 LightGray, and
            ' 8 White again because (8 - 1) Mod 7 = 0. A material number of 0 would give -1, which
            ' matches no case, so that surface would not be painted.
            k11 = (ElMa3DCom.NumMat(kdraw) - 1) Mod 7
            Select Case k11
                Case 0
                    ElMa3DCom.PaintExe(gr, 8, System.Drawing.Color.White, kind)
                Case 1
                    ElMa3DCom.PaintExe(gr, 8, System.Drawing.Color.LightBlue, kind)
                Case 2
                    ElMa3DCom.PaintExe(gr, 8, System.Drawing.Color.LightGreen, kind)
                Case 3
                    ElMa3DCom.PaintExe(gr, 8, System.Drawing.Color.LightCyan, kind)
                Case 4
                    ElMa3DCom.PaintExe(gr, 8, System.Drawing.Color.LightPink, kind)
                Case 5
                    ElMa3DCom.PaintExe(gr, 8, System.Drawing.Color.LightYellow, kind)
                Case 6
                    ElMa3DCom.PaintExe(gr, 8, System.Drawing.Color.LightGray, kind)
            End Select

        Next k
        ' The red ring has a radius of 4 pixels, drawn in an 8 by 8 box starting 4 pixels left of
        ' and above the node's point.
        If n1 > 0 Then       ' 結合点の描画'
            xb = ElMa3DCom.Xscreen(n1)
            yb = ElMa3DCom.Yscreen(n1)
            ElMa3DCom.XYCalc(xb, yb)
            Dim Bb, Aa As Single
            Aa = 4
            Bb = 2 * Aa
            gr.DrawEllipse(System.Drawing.Pens.Red, xb - Aa, yb - Aa, Bb, Bb)

        End If
    End Sub

    ''' <summary>
    ''' Runs the merge. It checks both files open, reads and snapshots the base file, then reads the
    ''' added file and rejects a different KindField. It then optionally shifts the added structure
    ''' onto the joint, merges nodes, materials and elements, and restores the base boundary data.
    ''' Any failure shows a message and stops before the shared state is assembled.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim ierr, k As Integer
        Dim Rlenmax1, dum As Single
        Dim b As System.Exception

        ElMa3DCom.Fm = TextBox1.Text
        ElMa3DCom.Fadd = TextBox2.Text
        ' Each file is opened and closed at once, only to confirm it opens before any data is
        ' read; a failure clears KfileOK.
        Try                          '---- データファイルのオープン処理 -
            Dim inpData As New System.IO.StreamReader(ElMa3DCom.Fm)
            inpData.Close()   ' File Close'
        Catch b
            ElMa3DCom.KfileOK = 0
            MsgBox("ベース構造ファイルが開けません！", , "オープンエラー")

            Exit Sub
        End Try
        Try                          '---- データファイルのオープン処理 -
            Dim inpData As New System.IO.StreamReader(ElMa3DCom.Fadd)
            inpData.Close()   ' File Close'
        Catch b
            ElMa3DCom.KfileOK = 0
            MsgBox("追加構造ファイルが開けません！", , "オープンエラー")

            Exit Sub
        End Try

        ierr = 0
        Try
            ElMa3DCom.DfileInputU(ElMa3DCom.Fm)
        Catch b
            ierr = -1
        End Try
        If ierr < 0 Then
            ElMa3DCom.KfileOK = 0
            MsgBox("ベース構造ファイルを読み込めません！", , "ファイルエラー")   'EndAction'
            Exit Sub
        Else
            Application.DoEvents()
            k = 0
            ElMa3DCom.SLengthCalc(k, Rlenmax1)
            DataStore1()    ' ワークにデータを格納する。
            ' The base KindField is saved because the next read overwrites it; structures of
            ' different analysis kinds are not merged.
            Dim kdif1 As Integer
            kdif1 = ElMa3DCom.KindField
            ierr = 0
            Try
                ElMa3DCom.DfileInputU(ElMa3DCom.Fadd)
            Catch b
                ierr = -1
            End Try
            If ierr < 0 Then
                ElMa3DCom.KfileOK = 0
                MsgBox("追加構造ファイルを読み込めません！", , "ファイルエラー")   'EndAction'
                Exit Sub
            Else
                Application.DoEvents()
                If kdif1 <> ElMa3DCom.KindField Then
                    MsgBox("２つの構造で解析種類が違います！", , "ファイル指定エラー")
                    Exit Sub
                Else
                    ' Rlenmax1 from this call, on the added structure, is square-rooted and passed
                    ' to ReNumPoint, whose merge tolerance is a tenth of it.
                    ElMa3DCom.SLengthCalc(k, Rlenmax1)
                    Rlenmax1 = Math.Sqrt(Rlenmax1)
                    DataStore2()            ' 追加 ファイル のデータを退避
                    If KindAssem3 > 0 Then          ' 結合点の指定'
                        ' Val gives 0 for non-numeric text, and 0 then fails the range check
                        ' below.
                        KP3base = Val(TextBox3.Text)
                        KP3add = Val(TextBox4.Text)
                        ierr = 0
                        If KP3base < 1 Or KP3base > Npoint1 Then ierr = 1
                        If KP3add < 1 Or KP3add > Npoint2 Then ierr = 1
                        If ierr > 0 Then
                            MsgBox("結合点の節点番号にエラーがあります！", , "結合点設定エラー")
                            Exit Sub
                        End If
                        ' This must come before ReNumPoint so the shifted coordinates are the ones
                        ' merged.
                        NewData2()      '  追加ﾌｧｲﾙのデータを変更する'
                    End If
                    ' The order matters: ReNumPoint fills NumPoint2 and the merged coordinates,
                    ' Assemble renumbers elements through NumPoint2, and DfilePrep restores the
                    ' base data last.
                    ReNumPoint(Rlenmax1)    ' ｘ，ｙ，ｚ座標データの作成
                    Assemble()            ' 結合処理'
                    DfilePrep()
                    ' Yes sets InOut to 1 and opens AnalDat6; either way this form then closes.
                    dum = MsgBox("合成構造を解析用データファイルへ出力しますか？", MsgBoxStyle.YesNo, "計算終了確認")
                    If dum = MsgBoxResult.Yes Then
                        ElMa3DCom.InOut = 1
                        Dim AnalDat6Form As New AnalDat6
                        AnalDat6Form.Show()
                    End If
                    Me.Close()

                End If
            End If
        End If

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' KfileOK is cleared before the dialog and set to 1 only by OpenFileDialog1_FileOk, so the
    ''' base file name changes only when the user confirms a file. FilterIndex 2 preselects the .dat
    ''' filter because filter indices count from 1.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        ElMa3DCom.KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = ElMa3DCom.Fm
        OpenFileDialog1.ShowDialog()
        If ElMa3DCom.KfileOK > 0 Then
            ElMa3DCom.Fm = OpenFileDialog1.FileName
            TextBox1.Text = ElMa3DCom.Fm
        End If

    End Sub

    ''' <summary>
    ''' Works the same way as Button3_Click, for the added file name and TextBox2.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        ElMa3DCom.KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = ElMa3DCom.Fadd
        OpenFileDialog1.ShowDialog()
        If ElMa3DCom.KfileOK > 0 Then
            ElMa3DCom.Fadd = OpenFileDialog1.FileName
            TextBox2.Text = ElMa3DCom.Fadd
        End If

    End Sub

    ''' <summary>
    ''' When no base name is set, TmpFileIn is called before the names are shown. The form starts in
    ''' coincident-node mode with the joint inputs hidden.
    ''' </summary>
    Private Sub ElMa3DDat9_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If ElMa3DCom.Fm = "" Then ElMa3DCom.TmpFileIn()
        TextBox1.Text = ElMa3DCom.Fm
        TextBox2.Text = ElMa3DCom.Fadd
        KindAssem3 = 0
        RadioButton1.Checked = True
        Label5.Visible = False
        Label6.Visible = False
        TextBox3.Visible = False
        TextBox4.Visible = False

    End Sub


    ''' <summary>
    ''' Previews both structures at one common scale. The first pass reads each file, centers it and
    ''' combines the per-axis values from AxisCheckM into a shared Rlenmax. The second pass projects
    ''' each file at that size and merges the screen extents from AxisCheck2, so DrawScale can fit
    ''' both. Picture1Draw and Picture2Draw then reload and draw each file.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim sname1, sname2 As String
        Dim k1, k2, kf, kdif As Integer
        Dim Dx, Hfactb, Rlenmodelb, Xmaxb, Xminb, Ymaxb, Yminb As Single
        Dim Zrot As Single

        Dim distx, FontHeight, XAmaxb, XAminb, YAmaxb, YAminb As Single
        Dim Xmax(3), Xmin(3), Ymax(3), Ymin(3) As Single

        ElMa3DCom.Fm = TextBox1.Text
        ElMa3DCom.Fadd = TextBox2.Text
        For kf = 1 To 2
            If kf = 1 Then
                sname2 = ElMa3DCom.Fm
                sname1 = "ベース構造ファイルが開けません！"
            Else
                sname2 = ElMa3DCom.Fadd
                sname1 = "追加構造ファイルが開けません！"
            End If
            If System.IO.File.Exists(sname2) = True Then             '　データの入力'
                Try
                    ElMa3DCom.DfileInputU(sname2)
                Catch ex As Exception
                    MsgBox(sname1, , "ファイルエラー")           'EndAction'
                    Exit Sub
                End Try
                Application.DoEvents()               ' 座標変換と可視面の表示'
                ElMa3DCom.Elem3DPrep()              '　ﾃﾞｰﾀ作成'
                ElMa3DCom.AxisCheck(ElMa3DCom.KE1, ElMa3DCom.KE2, ElMa3DCom.Rlenmax)
                For k1 = 1 To 3
                    ' CenterPos is the midpoint of each axis range; for example, X from -10 to 30
                    ' gives 10. It is reset for each file, so after the loop it holds the added
                    ' file's center, which the second pass and DrawExecute use for both
                    ' structures.
                    ElMa3DCom.CenterPos(k1) = 0.5 * (ElMa3DCom.AxisMin(k1) + ElMa3DCom.AxisMax(k1))
                Next k1
                For k1 = 1 To ElMa3DCom.Npoint
                    ElMa3DCom.Xmodel(k1) = ElMa3DCom.Xdata(k1) - ElMa3DCom.CenterPos(1)
                    ElMa3DCom.Ymodel(k1) = ElMa3DCom.Ydata(k1) - ElMa3DCom.CenterPos(2)
                    ElMa3DCom.Zmodel(k1) = ElMa3DCom.Zdata(k1) - ElMa3DCom.CenterPos(3)
                Next k1

                ElMa3DCom.AxisCheckM(ElMa3DCom.KE1, ElMa3DCom.KE2, ElMa3DCom.Rlenmax, Xmin, Xmax)
                ' The first file's values are saved in Ymax and Ymin. For the second file, each
                ' axis keeps the smaller Xmax and the larger Xmin of the two, and Rlenmax becomes
                ' the largest Xmin − Xmax over the three axes.
                If kf = 1 Then
                    For k1 = 1 To 3
                        Ymax(k1) = Xmax(k1)
                        Ymin(k1) = Xmin(k1)
                    Next k1
                Else
                    For k1 = 1 To 3
                        If Ymax(k1) < Xmax(k1) Then Xmax(k1) = Ymax(k1)
                        If Ymin(k1) > Xmin(k1) Then Xmin(k1) = Ymin(k1)
                    Next k1
                    ElMa3DCom.Rlenmax = Xmin(1) - Xmax(1)
                    For k1 = 2 To 3
                        Dx = Xmin(k1) - Xmax(k1)
                        If Dx > ElMa3DCom.Rlenmax Then ElMa3DCom.Rlenmax = Dx
                    Next k1

                End If

            Else
                MsgBox(sname1, , "オープンエラー")
                Exit Sub

            End If
        Next kf

        ' The common size is kept in Rlenmaxb and written back into Rlenmax before each projection
        ' below and in DrawExecute.
        Rlenmaxb = ElMa3DCom.Rlenmax
        If KindAssem3 > 0 Then          ' 結合点の指定'
            KP3base = Val(TextBox3.Text)
            KP3add = Val(TextBox4.Text)
        End If
        For kf = 1 To 2
            If kf = 1 Then
                sname2 = ElMa3DCom.Fm
            Else
                sname2 = ElMa3DCom.Fadd
            End If
            ' Each file is read again because the shared state holds only the last structure read.
            ElMa3DCom.DfileInputU(sname2)               ' データの入力'

            Application.DoEvents()             ' 座標変換と可視面の表示'
            ElMa3DCom.Elem3DPrep()              '　ﾃﾞｰﾀ作成'

            For k1 = 1 To ElMa3DCom.Npoint
                ElMa3DCom.Xmodel(k1) = ElMa3DCom.Xdata(k1) - ElMa3DCom.CenterPos(1)
                ElMa3DCom.Ymodel(k1) = ElMa3DCom.Ydata(k1) - ElMa3DCom.CenterPos(2)
                ElMa3DCom.Zmodel(k1) = ElMa3DCom.Zdata(k1) - ElMa3DCom.CenterPos(3)
            Next k1

            ElMa3DCom.DistFactor = 3        ' ３次元データ用係数'
            ElMa3DCom.HFactor = 2       'デﾌｫﾙﾄ視点高さ'
            ElMa3DCom.ZRotate = 30      ' 初期回転角度'

            ElMa3DCom.Rlenmax = Rlenmaxb

            ElMa3DCom.Eyeh = ElMa3DCom.Rlenmax * ElMa3DCom.HFactor      '-------- 視点の高さ -------
            ElMa3DCom.Rlenmodel = ElMa3DCom.Rlenmax * ElMa3DCom.DistFactor               '-------- ３次元ﾃﾞｰﾀ用係数の設定 -

            Hfactb = 0.8 * ElMa3DCom.Rlenmax            '-------- デフォルトによる視野面の計算 -----'

            ElMa3DCom.TmatrixCalD(0, 0, ElMa3DCom.ZRotate, ElMa3DCom.TransMat)
            ElMa3DCom.ModelTrans(ElMa3DCom.Npoint, ElMa3DCom.Xmodel, ElMa3DCom.Ymodel, ElMa3DCom.Zmodel)   '-　平行移動回転　')
            Application.DoEvents()
            ElMa3DCom.CoordiChange(ElMa3DCom.Rlenmodel)
            Application.DoEvents()             ' 1部省略をもとに戻す。'

            ElMa3DCom.PerspecCalc(ElMa3DCom.KE1, ElMa3DCom.KE2, Hfactb, ElMa3DCom.Xview, ElMa3DCom.Yview, ElMa3DCom.Zview, ElMa3DCom.Xscreen, ElMa3DCom.Yscreen)
            Application.DoEvents()             ' 1部省略をもとに戻す。'

            ElMa3DCom.AxisCheck2(ElMa3DCom.KE1, ElMa3DCom.KE2, ElMa3DCom.XaxisMin, XAmaxb, ElMa3DCom.YaxisMin, YAmaxb)

            ' The first file's screen extents are saved. For the second file, XaxisMin and
            ' YaxisMin take the smaller values and XAmaxb and YAmaxb the larger, giving a box that
            ' encloses both projections.
            If kf = 1 Then
                XAminb = ElMa3DCom.XaxisMin
                Xmaxb = XAmaxb
                YAminb = ElMa3DCom.YaxisMin
                Ymaxb = YAmaxb
            Else
                If XAminb < ElMa3DCom.XaxisMin Then ElMa3DCom.XaxisMin = XAminb
                If Xmaxb > XAmaxb Then XAmaxb = Xmaxb
                If YAminb < ElMa3DCom.YaxisMin Then ElMa3DCom.YaxisMin = YAminb
                If Ymaxb > YAmaxb Then YAmaxb = Ymaxb
            End If
        Next kf

        Dim DpiXr, DpiYr, dcx As Single
        Dim dcy, Dx1, Dy1 As Single
        Dim gr As System.Drawing.Graphics
        gr = PictureBox1.CreateGraphics       ' Graphicｵﾌﾞｼﾞｪｸﾄの生成'

        DpiXr = gr.DpiX
        DpiYr = gr.DpiY
        ' The drawing area comes from the margins the Paint handlers set, and DrawScale fits the
        ' combined extents into it using the screen DPI.
        Dx1 = ElMa3DCom.Xupper - ElMa3DCom.Xlower
        Dy1 = ElMa3DCom.Yupper - ElMa3DCom.Ylower
        ElMa3DCom.DrawScale(DpiXr, DpiYr, Dx1, Dy1, ElMa3DCom.XaxisMin, XAmaxb, ElMa3DCom.YaxisMin, YAmaxb)
        gr.Dispose()
        ' Each picture is drawn in its own Try, so a failure on one still lets the other draw.
        Try
            Picture1Draw()
        Catch ex As Exception
            sname1 = "ﾍﾞｰｽﾌｧｲﾙの構造図は作画できません！"
            MsgBox(sname1, , "作画エラー")
        End Try
        Try
            Picture2Draw()
        Catch ex As Exception
            sname1 = "追加ﾌｧｲﾙの構造図は作画できません！"
            MsgBox(sname1, , "作画エラー")
        End Try

    End Sub

    ''' <summary>
    ''' Sets the drawing area to the box inset 20 pixels on each side (width 400 gives X from 20 to
    ''' 380) and clears the box. The structure drawn with CreateGraphics is not redrawn here, so a
    ''' repaint leaves the box blank until Button5 is clicked again. Both Paint handlers write the
    ''' same shared bounds.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        ' Manual Redraw'
        Dim gr As System.Drawing.Graphics = e.Graphics
        ElMa3DCom.Xlower = 20
        ElMa3DCom.Xupper = PictureBox1.Width - 20
        ElMa3DCom.Ylower = 20
        ElMa3DCom.Yupper = PictureBox1.Height - 20
        gr.Clear(System.Drawing.Color.White)

    End Sub

    Private Sub PictureBox2_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox2.Paint
        ' Manual Redraw'
        Dim gr As System.Drawing.Graphics = e.Graphics
        ElMa3DCom.Xlower = 20
        ElMa3DCom.Xupper = PictureBox2.Width - 20
        ElMa3DCom.Ylower = 20
        ElMa3DCom.Yupper = PictureBox2.Height - 20
        gr.Clear(System.Drawing.Color.White)

    End Sub

    ''' <summary>
    ''' Switches back to coincident-node mode and hides the joint inputs; clicking again when
    ''' already in that mode changes nothing.
    ''' </summary>
    Private Sub RadioButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton1.Click

        If KindAssem3 > 0 Then
            KindAssem3 = 0
            Label5.Visible = False
            Label6.Visible = False
            TextBox3.Visible = False
            TextBox4.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Switches to joint mode and shows the two joint node text boxes that Button1_Click and
    ''' Button5_Click read.
    ''' </summary>
    Private Sub RadioButton2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton2.Click

        If KindAssem3 = 0 Then
            KindAssem3 = 1
            Label5.Visible = True
            Label6.Visible = True
            TextBox3.Visible = True
            TextBox4.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' This is the only place KfileOK is set to 1, which is the value Button3_Click and
    ''' Button4_Click test after the dialog closes.
    ''' </summary>
    Private Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk

        ElMa3DCom.KfileOK = 1

    End Sub
End Class
