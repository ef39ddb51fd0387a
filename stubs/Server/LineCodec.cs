// Part of the stand-ins: the escaping of the line protocol's fields, compiled into the stand-in server and into stubs/Libraries.
using System.Text;

namespace StandIn
{
    /// <summary>Inside a field \\ \t \n \r stand for backslash, tab, LF, CR.</summary>
    static class LineCodec
    {
        public static string Escape(string s) => (s ?? "").Replace("\\", "\\\\").Replace("\t", "\\t").Replace("\n", "\\n").Replace("\r", "\\r");

        public static string Unescape(string s)
        {
            StringBuilder b = new StringBuilder();
            for (int i = 0; i < s.Length; i++)
            {
                char c = s[i];
                if (c == '\\' && i + 1 < s.Length)
                {
                    c = s[++i];
                    c = c == 't' ? '\t' : c == 'n' ? '\n' : c == 'r' ? '\r' : c;
                }
                b.Append(c);
            }
            return b.ToString();
        }
    }
}
