/*
 * Removes all spaces and then pads every run of digits to at least cntZero digits; e.g. "A1-23"
 * with cntZero 3 becomes "A001-023".
 */
using System;


namespace milania
{
    public static class StringFuntion
    {
        public static string Noramlize_Zero_Digit(string source, int cntZero)
        {
            // The trailing space acts as a final non-digit so the last digit run is flushed; Trim
            // removes it again.
            source = source.Replace(" ", "") + " ";
            string res = ""; string zer = new String('0', cntZero); string digit = "";
            foreach (Char c in source)
            {
                if (c < '0' || c > '9')
                {
                    if (digit != "")
                        res += String.Format("{0:" + zer + "}", Convert.ToInt32(digit));

                    res += c;
                    digit = "";
                }
                else
                    digit += c;
            }
            return res.Trim();
        }
    }
}
