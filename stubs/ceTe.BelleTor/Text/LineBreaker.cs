// Stand-in for the ceTe.BelleTor line breaker (not the maker's code): breaks text into lines that fit a width.
using System.Collections.Generic;

namespace ceTe.BelleTor.Text
{
    public class LineBreaker
    {
        private static readonly LineBreaker defaultBreaker = new LineBreaker();

        public static LineBreaker Default { get { return defaultBreaker; } }

        /// <summary>Breaks at line feeds and, where a line is wider than width, between words.</summary>
        internal List<string> Break(string text, Font font, float size, float width)
        {
            var lines = new List<string>();
            foreach (string paragraph in (text ?? string.Empty).Replace("\r\n", "\n").Split('\n'))
            {
                string line = null;
                foreach (string word in paragraph.Split(' '))
                {
                    string candidate = line == null ? word : line + " " + word;
                    if (line != null && font.GetTextWidth(candidate, size) > width)
                    {
                        lines.Add(line);
                        line = word;
                    }
                    else
                    {
                        line = candidate;
                    }
                }
                lines.Add(line ?? string.Empty);
            }
            return lines;
        }
    }
}
