' Holds the shared constants of an audio-to-mp3 converter: status and error texts shown to the
' user, numeric result and file-type codes, process and path names, ID3v1 tag layout values, and
' the default encoder settings written into a fresh ini file. The code holds no state and needs no
' calls in any order.
Option Explicit On
Imports System.Threading.Thread


Module Mod_const
    ''' <summary>
    ''' Counter start and increment values, 0 and 1.
    ''' </summary>
    Public Const CNT_MIN                As Integer = 0
    Public Const CNT_STEP               As Integer = 1
    ''' <summary>
    ''' A .NET custom date format with HH, so hours appear in 24-hour form with seconds, separated
    ''' by slashes and colons.
    ''' </summary>
    Public Const DATEFORMAT_STR         As String = "yyyy/MM/dd HH:mm:ss"

    Public Const DISC_001               As String = "mp3に変換したいファイルを下のボックスにD＆Dして下さい．"
    Public Const DISC_002               As String = "lame.exe コマンドライン"
    Public Const DISC_003               As String = "総変換曲数は "
    Public Const DISC_004               As String = " 曲です．"
    Public Const DISC_005               As String = "変換後のmp3を保存するフォルダを選択して下さい．"
    ''' <summary>
    ''' Each progress text begins with a space, so it reads naturally after a track number placed in
    ''' front of it.
    ''' </summary>
    Public Const DISC_PROCS_001         As String = " 曲目変換中..."
    Public Const DISC_PROCS_002         As String = " 曲目[再]変換 準備中..."
    Public Const DISC_PROCS_003         As String = " 曲目[再]変換中..."
    Public Const DISC_PROCS_004         As String = " 曲目 ID3 TAG情報設定中..."
    Public Const DISC_PROCS_005         As String = " 曲目 更新日時書き換え中..."
    Public Const DISC_PROCS_006         As String = "変換完了"
    Public Const DISC_PROCS_007         As String = "オリジナルファイルがありません..."
    Public Const DISC_PROCS_008         As String = "変換処理を中断しました."
    Public Const DISC_PROCS_009         As String = "ファイル拡張子を設定中..."
    Public Const DISC_PROCS_010         As String = "ファイル完全パスを設定中..."
    Public Const DISC_PROCS_011         As String = "ファイルパスを抽出中..."
    Public Const DISC_PROCS_012         As String = "ファイルタイプを判別中..."
    Public Const DISC_PROCS_013         As String = "ファイル名をリストに登録中..."
    Public Const DISC_PROCS_014         As String = "ファイル更新日時を抽出中..."
    Public Const DISC_PROCS_015         As String = "ファイル名をソート中..."
    Public Const DISC_PROCS_016         As String = "ファイル名をリストに再登録中..."

    ''' <summary>
    ''' With the COMSPEC environment variable naming the command interpreter, "/c" makes that
    ''' interpreter run one command and then exit.
    ''' </summary>
    Public Const COMMAND_CLOSE          As String = "/c"
    Public Const COMMAND_OPEN           As String = "Open"
    Public Const COMMAND_COMSPEC        As String = "COMSPEC"


    ''' <summary>
    ''' Result codes 0 to 4 each have a matching _MSG text below; ERR_EMPTY has none, and its value
    ''' 999 sits well apart from that range.
    ''' </summary>
    Public Const ERR_NONE               As Integer = 0
    Public Const ERR_NO_CHANGE          As Integer = 1
    Public Const ERR_TAG_READ_FALSE     As Integer = 2
    Public Const ERR_TAG_WRITE_FALSE    As Integer = 3
    Public Const ERR_LWT_FALSE          As Integer = 4
    Public Const ERR_EMPTY              As Integer = 999

    Public Const ERR_NONE_MSG           As String = "変換は正常終了しました．"
    Public Const ERR_NO_CHANGE_MSG      As String = "mp3への変換が失敗しました．"
    Public Const ERR_TAG_READ_FALSE_MSG As String = "ID3 TAG V1.00 を読めませんでした．"
    Public Const ERR_TAG_WRITE_FALSE_MSG As String = "ID3 TAG V1.00 を書き込めませんでした．"
    Public Const ERR_LWT_FALSE_MSG      As String = "ファイルの更新日時をオリジナルと同じに設定できませんでした．"

    ''' <summary>
    ''' An ID3v1 tag takes the last 128 bytes of an mp3 file and starts with the three letters TAG.
    ''' </summary>
    Public Const TAGID                  As String = "TAG"
    Public Const TAG_SIZE               As Integer = 128

    Public Const LAMEPROCESSNAME        As String = "lame"
    Public Const CMDPROCESSNAME         As String = "cmd"

    ''' <summary>
    ''' Ends with a backslash, so a file name can be appended directly to form a path.
    ''' </summary>
    Public Const TMPPATH                As String = "_@mp3Converter_temp@_\"

    Public Const LAMEPATH               As String = "lame.exe"

    Public Const FILE_SUB_MP3           As String = ".mp3"
    Public Const INI_FILE               As String = "mp3conv.ini"
    ''' <summary>
    ''' SRC_FILE ends with a dot and DST_FILE does not, so "src." &amp; "wav" gives "src.wav".
    ''' </summary>
    Public Const SRC_FILE               As String = "src."
    Public Const DST_FILE               As String = "dst"

    ''' <summary>
    ''' FT_ERR is negative, keeping the error code apart from the no-type value 0 and the file types
    ''' 1 and 2.
    ''' </summary>
    Public Const FT_ERR                 As Integer = -1
    Public Const FT_NOP                 As Integer = 0
    Public Const FT_WAV                 As Integer = 1
    Public Const FT_MP3                 As Integer = 2

    Public Const TITLE_ERR_MSG          As String = "エラー"
    Public Const ERR_MSG_001            As String = "ERR_001 : cmd.exeが既に動作しています．エンコードできません．エンコードするには現在動作中のcmd.exeを終了して下さい．"
    Public Const ERR_MSG_002            As String = "ERR_002 : mp3保存先フォルダが存在しません．"
    Public Const ERR_MSG_003            As String = "ERR_003 : mp3保存先フォルダを選択していません．"
    Public Const ERR_MSG_004            As String = "ERR_004 : リストが空です．変換しません．"
    ''' <summary>
    ''' These two messages end with a newline, so any text placed after them starts on its own line.
    ''' </summary>
    Public Const ERR_MSG_005            As String = "ERR_005 : iniファイルを作成できませんでした．" & ControlChars.NewLine
    Public Const ERR_MSG_006            As String = "ERR_006 : ファイル種別判定時にエラーが発生しました．" & ControlChars.NewLine
    Public Const ERR_MSG_010            As String = "ERR_010 : ﾌｧｲﾙｻｲｽﾞが2GBを超えています．"

    ''' <summary>
    ''' The two encoder command lines are identical except for the -b value, 192 versus 320.
    ''' </summary>
    Public Const DEFSETTING             As String = "--vbr-new -V0 -b192 -F -f -m s --notemp --nores --interch 1 -p -k"
    Public Const DEFSETTING2            As String = "--vbr-new -V0 -b320 -F -f -m s --notemp --nores --interch 1 -p -k"
    ''' <summary>
    ''' Section and key names used in the ini file; DEFINI's sections are SEC_DEF and SEC_ITEM
    ''' followed by 0 and 1, each with a KEY_CML entry.
    ''' </summary>
    Public Const SEC_DEF                As String = "def"
    Public Const SEC_ITEM               As String = "item"
    Public Const KEY_CML                As String = "cmline"

    ''' <summary>
    ''' Default ini contents: [def] and [item0] both hold DEFSETTING, [item1] holds DEFSETTING2, and
    ''' every line ends with a newline.
    ''' </summary>
    Public Const DEFINI                 As String = _
        "[def]" & ControlChars.NewLine & _
        "cmline=" & DEFSETTING & ControlChars.NewLine & _
        "[item0]" & ControlChars.NewLine & _
        "cmline=" & DEFSETTING & ControlChars.NewLine & _
        "[item1]" & ControlChars.NewLine & _
        "cmline=" & DEFSETTING2 & ControlChars.NewLine

End Module
