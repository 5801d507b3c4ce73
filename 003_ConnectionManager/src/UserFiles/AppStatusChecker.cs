/*
 * Contract for types that return both application flags in one AppStatus.
 */
namespace ConnectionManager.UserFiles
{
    /// <summary>
    /// 各アプリケーションが起動済みかチェック
    /// </summary>
    interface AppStatusChecker
    {
        AppStatus getAppStatus();

    }
}
