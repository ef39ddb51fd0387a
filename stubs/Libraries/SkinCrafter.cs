// Stand-in for the SkinCrafter skin engine (namespace Manva.Web.SkinCrafter): keeps the skin settings it is given and draws nothing.
using System.Collections.Generic;

namespace Manva.Web.SkinCrafter
{
    /// <summary>
    /// Windows are named by their handle. Without the engine the controls keep their own look,
    /// so the calls only record which window gets which skin.
    /// </summary>
    public class SkinCrafter
    {
        private readonly Dictionary<int, string> customSkins = new Dictionary<int, string>();
        private readonly HashSet<int> excluded = new HashSet<int>();
        private readonly HashSet<int> undecorated = new HashSet<int>();

        private bool applied;

        public void ApplySkin()
        {
            applied = true;
        }

        public void ExcludeWnd(int hwnd, bool exclude)
        {
            if (exclude) excluded.Add(hwnd); else excluded.Remove(hwnd);
        }

        public void SetCustomSkinWnd(int hwnd, string skinName, bool redraw)
        {
            customSkins[hwnd] = skinName;
        }

        public void DoNotDecorate(int hwnd)
        {
            undecorated.Add(hwnd);
        }

        public void DoDecorate(int hwnd)
        {
            undecorated.Remove(hwnd);
        }
    }
}
