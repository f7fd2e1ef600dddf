using System;
using System.Text;

namespace WelnoVex.General
{
    /// <summary>
    /// Indents the one-piece-per-line text of XmlCode: every element line by its nesting depth,
    /// its attribute lines one level deeper. Blank lines are kept as they are.
    /// </summary>
    public class XMLFormat
    {
        public string Format(string xml, int indent)
        {
            StringBuilder output = new StringBuilder();
            string[] lines = xml.Split(new string[] { "\r\n", "\n" }, StringSplitOptions.None);
            int depth = 0;
            bool inTag = false;

            // A trailing line break leaves one empty last line, which is not written again.
            int count = lines.Length;
            if (count > 0 && lines[count - 1].Length == 0)
                count--;

            for (int i = 0; i < count; i++)
            {
                string line = lines[i].Trim();
                int level = depth;

                if (line.Length == 0)
                {
                    output.Append("\r\n");
                    continue;
                }

                if (inTag)
                {
                    // An attribute line of an open tag; "/>" closes the element, ">" opens it.
                    level = depth + 1;
                    if (line.EndsWith("/>"))
                        inTag = false;
                    else if (line.EndsWith(">"))
                    {
                        inTag = false;
                        depth++;
                    }
                }
                else if (line.StartsWith("</"))
                {
                    depth--;
                    level = depth;
                }
                else if (line.StartsWith("<") && !line.StartsWith("<?") && !line.StartsWith("<!") && !line.EndsWith("/>"))
                {
                    // An opening tag: complete on its line, or followed by attribute lines.
                    if (line.EndsWith(">"))
                        depth++;
                    else
                        inTag = true;
                }

                if (level < 0)
                    level = 0;
                output.Append(new string(' ', level * indent) + line + "\r\n");
            }

            return output.ToString();
        }
    }
}
