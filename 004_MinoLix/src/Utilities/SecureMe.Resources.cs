/*
 * Small static string helpers; DecodeBase64Unicode supplies the masks and control names used by
 * the form code.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Resources;

using MinoLix.Controls.FlexForm.Controls;
using MinoLix.Controls.FlexForm.Data.Definition;

namespace Utilities
{
    internal class TextHelpers
    {

        static internal void DoNothingWithFlag(bool x)
        {
        }

        static internal string InvertChars(string word)
        {
            string buildWord = "";

            for (int i = 0; i < word.Length; i++)
            {
                // The byte cast keeps only the low 8 bits, so 'A' (65) becomes 190, and a char of
                // 321 also becomes 190.
                buildWord += (char)(255 - (byte)word[i]);
            }

            return buildWord;
        }

        static internal string DecodeBase64Unicode(string param)
        {
            // Invalid base64 throws FormatException; the bytes are read as UTF-16 little-endian,
            // two per character.
            byte[] buffer = Convert.FromBase64String(param);

            string value = Encoding.Unicode.GetString(buffer, 0, buffer.Length);

            return value;
        }

        static internal int ReturnZero()
        {
            return 0;
        }

        static internal object ReturnNull()
        {
            return null;
        }

        static internal void DoNothing()
        {
            return;
        }
    }
}
