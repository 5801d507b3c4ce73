namespace ConnectionManager.UserFiles
{
    /// <summary>
    /// Only static fields are read; the public constructor has no effect on them.
    /// </summary>
    class StaticVariables
    {
        /// <summary>
        /// Creating an instance gives access to nothing the static fields don't already provide.
        /// </summary>
        public StaticVariables()
        { }

        // マーケットスピード

        // 共通
        /// <summary>
        /// MarketSpeedのウィンドウタイトル
        /// </summary>
        public static string titleMarketSpeed = "MarketSpeed";
        /// <summary>
        /// 楽天リアルタイムニュースヘッドラインのウィンドウタイトル
        /// </summary>
        public static string titleRakutenRSS = "RSS";
        /// <summary>
        /// ツールメニューのウィンドウタイトル
        /// </summary>
        public static string titleToolMenu = "ToolMenu";
        /// <summary>
        /// 自動ログイン用：通常の待ち時間
        /// </summary>
        public static int manuSleepTime = 5000;
        /// <summary>
        /// 自動ログイン用：短縮待ち時間
        /// </summary>
        public static int manuSleepTimeShort = 1000;

        // デスクトップ
        /// <summary>
        /// デスクトップマネージャのウィンドウタイトル
        /// </summary>
        public static string titleDesktopManager = "DesktopSidebar";

        // プロセス名
        /// <summary>
        /// Market Speedのプロセス名
        /// </summary>
        public static string appNameMarketSpeed = "Market Speed";
        /// <summary>
        /// デスクトップマネージャのプロセス名
        /// </summary>
        public static string appNameDesktopManager = "岡三デスクトップ";
    }
}
