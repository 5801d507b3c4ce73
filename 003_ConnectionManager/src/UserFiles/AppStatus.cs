/*
 * Pairs two boolean flags, mainApp and rssApp, passed around as one value.
 */
namespace ConnectionManager.UserFiles
{
    /// <summary>
    /// 各種アプリケーションの定義
    /// </summary>
    struct AppStatus
    {
        public bool mainApp;
        public bool rssApp;
    }
}
