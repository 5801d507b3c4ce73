using System.Drawing;

namespace ConnectionManager
{
    /// <summary>
    /// 位置情報保持用構造体
    /// </summary>
    struct EPoint
    {
        /// <summary>
        /// Only meaningful when isValid is true.
        /// </summary>
        public Point point;     // 位置
        /// <summary>
        /// Defaults to false, so a new EPoint is invalid until set.
        /// </summary>
        public bool isValid;    // 有効 or 無効
    }
}
