<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ElMa3DMenu
    Inherits System.Windows.Forms.Form

    'Form は Dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents Data As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFile0 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFile1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFile3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFile5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFile6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFile7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFile8 As System.Windows.Forms.MenuItem
    Friend WithEvents menuCalc As System.Windows.Forms.MenuItem
    Friend WithEvents menuPost As System.Windows.Forms.MenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MenuVector As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCal0 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuContour As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEnd As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFile9 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFile10 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFile11 As System.Windows.Forms.MenuItem
    Friend WithEvents UseFileA As System.Windows.Forms.MenuItem
    Friend WithEvents UseFileA1 As System.Windows.Forms.MenuItem
    Friend WithEvents UseFileA2 As System.Windows.Forms.MenuItem
    Friend WithEvents UseFileA3 As System.Windows.Forms.MenuItem
    Friend WithEvents UseFileA4 As System.Windows.Forms.MenuItem
    Friend WithEvents UseFileA5 As System.Windows.Forms.MenuItem
    Friend WithEvents UseFileA6 As System.Windows.Forms.MenuItem
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents MenuVolume As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFile12 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuBoundS As System.Windows.Forms.MenuItem
    Friend WithEvents MenuOption As System.Windows.Forms.MenuItem
    Friend WithEvents MenuOpt1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuOpt2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuOpt3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPostM As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCalB As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPostKD As System.Windows.Forms.MenuItem
    Friend WithEvents Label4 As System.Windows.Forms.Label

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.Data = New System.Windows.Forms.MenuItem()
        Me.MenuFile0 = New System.Windows.Forms.MenuItem()
        Me.MenuFile1 = New System.Windows.Forms.MenuItem()
        Me.MenuFile3 = New System.Windows.Forms.MenuItem()
        Me.MenuOption = New System.Windows.Forms.MenuItem()
        Me.MenuOpt1 = New System.Windows.Forms.MenuItem()
        Me.MenuOpt2 = New System.Windows.Forms.MenuItem()
        Me.MenuOpt3 = New System.Windows.Forms.MenuItem()
        Me.MenuFile5 = New System.Windows.Forms.MenuItem()
        Me.MenuFile6 = New System.Windows.Forms.MenuItem()
        Me.MenuFile7 = New System.Windows.Forms.MenuItem()
        Me.MenuBoundS = New System.Windows.Forms.MenuItem()
        Me.MenuFile8 = New System.Windows.Forms.MenuItem()
        Me.MenuFile9 = New System.Windows.Forms.MenuItem()
        Me.MenuFile10 = New System.Windows.Forms.MenuItem()
        Me.MenuFile11 = New System.Windows.Forms.MenuItem()
        Me.MenuFile12 = New System.Windows.Forms.MenuItem()
        Me.UseFileA = New System.Windows.Forms.MenuItem()
        Me.UseFileA1 = New System.Windows.Forms.MenuItem()
        Me.UseFileA2 = New System.Windows.Forms.MenuItem()
        Me.UseFileA3 = New System.Windows.Forms.MenuItem()
        Me.UseFileA4 = New System.Windows.Forms.MenuItem()
        Me.UseFileA5 = New System.Windows.Forms.MenuItem()
        Me.UseFileA6 = New System.Windows.Forms.MenuItem()
        Me.menuCalc = New System.Windows.Forms.MenuItem()
        Me.MenuCal0 = New System.Windows.Forms.MenuItem()
        Me.MenuVolume = New System.Windows.Forms.MenuItem()
        Me.MenuCalB = New System.Windows.Forms.MenuItem()
        Me.menuPost = New System.Windows.Forms.MenuItem()
        Me.MenuContour = New System.Windows.Forms.MenuItem()
        Me.MenuVector = New System.Windows.Forms.MenuItem()
        Me.MenuPostM = New System.Windows.Forms.MenuItem()
        Me.MenuPostKD = New System.Windows.Forms.MenuItem()
        Me.MenuEnd = New System.Windows.Forms.MenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.Data, Me.menuCalc, Me.menuPost, Me.MenuEnd})
        '
        'Data
        '
        Me.Data.Index = 0
        Me.Data.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuFile0, Me.MenuFile1, Me.MenuFile3, Me.MenuOption, Me.MenuFile5, Me.MenuFile6, Me.MenuFile7, Me.MenuBoundS, Me.MenuFile8, Me.MenuFile9, Me.MenuFile10, Me.MenuFile11, Me.MenuFile12, Me.UseFileA})
        Me.Data.Text = "解析データ    "
        '
        'MenuFile0
        '
        Me.MenuFile0.Index = 0
        Me.MenuFile0.Text = "ファイル読み込み"
        '
        'MenuFile1
        '
        Me.MenuFile1.Index = 1
        Me.MenuFile1.Text = "データ入力・修正"
        '
        'MenuFile3
        '
        Me.MenuFile3.Index = 2
        Me.MenuFile3.Text = "ファイルへ保存"
        '
        'MenuOption
        '
        Me.MenuOption.Index = 3
        Me.MenuOption.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuOpt1, Me.MenuOpt2, Me.MenuOpt3})
        Me.MenuOption.Text = "オプション"
        '
        'MenuOpt1
        '
        Me.MenuOpt1.Index = 0
        Me.MenuOpt1.Text = "バックアップファイル作成"
        '
        'MenuOpt2
        '
        Me.MenuOpt2.Index = 1
        Me.MenuOpt2.Text = "要素入力画面の表示"
        '
        'MenuOpt3
        '
        Me.MenuOpt3.Index = 2
        Me.MenuOpt3.Text = "節点入力画面の表示"
        '
        'MenuFile5
        '
        Me.MenuFile5.Index = 4
        Me.MenuFile5.Text = "構造の作画"
        '
        'MenuFile6
        '
        Me.MenuFile6.Index = 5
        Me.MenuFile6.Text = "構造モデルの移動"
        '
        'MenuFile7
        '
        Me.MenuFile7.Index = 6
        Me.MenuFile7.Text = "構造の合成"
        '
        'MenuBoundS
        '
        Me.MenuBoundS.Index = 7
        Me.MenuBoundS.Text = "各種境界面の一括設定"
        '
        'MenuFile8
        '
        Me.MenuFile8.Index = 8
        Me.MenuFile8.Text = "データチェック"
        '
        'MenuFile9
        '
        Me.MenuFile9.Index = 9
        Me.MenuFile9.Text = "要素面番号の変更"
        '
        'MenuFile10
        '
        Me.MenuFile10.Index = 10
        Me.MenuFile10.Text = "外郭の拡大メッシュ"
        '
        'MenuFile11
        '
        Me.MenuFile11.Index = 11
        Me.MenuFile11.Text = "要素の削除"
        '
        'MenuFile12
        '
        Me.MenuFile12.Index = 12
        Me.MenuFile12.Text = "X3Dファイルの出力"
        '
        'UseFileA
        '
        Me.UseFileA.Index = 13
        Me.UseFileA.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.UseFileA1, Me.UseFileA2, Me.UseFileA3, Me.UseFileA4, Me.UseFileA5, Me.UseFileA6})
        Me.UseFileA.Text = "最近使用したファイル"
        '
        'UseFileA1
        '
        Me.UseFileA1.Index = 0
        Me.UseFileA1.Text = "UseFileA1"
        '
        'UseFileA2
        '
        Me.UseFileA2.Index = 1
        Me.UseFileA2.Text = "UseFileA2"
        '
        'UseFileA3
        '
        Me.UseFileA3.Index = 2
        Me.UseFileA3.Text = "UseFileA3"
        '
        'UseFileA4
        '
        Me.UseFileA4.Index = 3
        Me.UseFileA4.Text = "UseFileA4"
        '
        'UseFileA5
        '
        Me.UseFileA5.Index = 4
        Me.UseFileA5.Text = "UseFileA5"
        '
        'UseFileA6
        '
        Me.UseFileA6.Index = 5
        Me.UseFileA6.Text = "UseFileA6"
        '
        'menuCalc
        '
        Me.menuCalc.Index = 1
        Me.menuCalc.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuCal0, Me.MenuVolume, Me.MenuCalB})
        Me.menuCalc.Text = "計算      "
        '
        'MenuCal0
        '
        Me.MenuCal0.Index = 0
        Me.MenuCal0.Text = "解析計算の実行"
        '
        'MenuVolume
        '
        Me.MenuVolume.Index = 1
        Me.MenuVolume.Text = "体積計算の実行"
        '
        'MenuCalB
        '
        Me.MenuCalB.Index = 2
        Me.MenuCalB.Text = "解析計算のバッチ処理"
        '
        'menuPost
        '
        Me.menuPost.Index = 2
        Me.menuPost.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuContour, Me.MenuVector, Me.MenuPostM, Me.MenuPostKD})
        Me.menuPost.Text = "後処理      "
        '
        'MenuContour
        '
        Me.MenuContour.Index = 0
        Me.MenuContour.Text = "等高線図の作画"
        '
        'MenuVector
        '
        Me.MenuVector.Index = 1
        Me.MenuVector.Text = "ベクトル図の作画（静解析）"
        '
        'MenuPostM
        '
        Me.MenuPostM.Index = 2
        Me.MenuPostM.Text = "解析結果の端数処理"
        '
        'MenuPostKD
        '
        Me.MenuPostKD.Index = 3
        Me.MenuPostKD.Text = "解析結果の主要値表示"
        '
        'MenuEnd
        '
        Me.MenuEnd.Index = 3
        Me.MenuEnd.Text = "終了"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(72, 64)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(339, 152)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = vbCrLf & "　　　静電界、静磁界、準定常電磁界に対応" & vbCrLf & vbCrLf & "　　       六面体２次要素を使用　　" & vbCrLf & vbCrLf & "　　［境界条件］節点の変数値、面の法線方向密度　　" & vbCrLf & vbCrLf & "　　［内" & _
    "部条件］電荷、電流、磁化" & vbCrLf & vbCrLf & vbCrLf
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Label2.Font = New System.Drawing.Font("ＭＳ ゴシック", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(136, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(192, 32)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "３次元電磁界解析"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(119, 286)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "説明書（PDFファイル）を参照"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(301, 321)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(187, 12)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "フリーソフト（著作権開放）　　　テスト工房"
        '
        'ElMa3DMenu
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(514, 347)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Menu = Me.MainMenu1
        Me.Name = "ElMa3DMenu"
        Me.Text = "ElMa3DMenu"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
