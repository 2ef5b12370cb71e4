/*
 * Spells an amount of money in Chinese capital numerals. It rounds the amount to whole cents and
 * writes the yuan part digit by digit from the most significant, each digit with its place unit
 * and each four-digit group closed by 万 or 亿. It then appends the 角 and 分 digits, or 整 when both
 * are zero.
 */
using System;
using System.Text;

namespace DentalLibrary
{
    /// <summary>
    /// 金额大写：1234.56 → 壹仟贰佰叁拾肆元伍角陆分，100 → 壹佰元整。
    /// </summary>
    public class DXzh
    {
        private const string Digits = "零壹贰叁肆伍陆柒捌玖";
        private static readonly string[] Units = { "", "拾", "佰", "仟" };
        private static readonly string[] Sections = { "", "万", "亿", "万亿" };

        public static string NumGetStr(double num)
        {
            // Works in whole cents, so 1234.56 gives yuan 1234, jiao 5 and fen 6; the sign is
            // dropped here and handled on the next line.
            long cents = (long)Math.Round(Math.Abs(num) * 100, MidpointRounding.AwayFromZero);
            long yuan = cents / 100;
            int jiao = (int)(cents / 10 % 10), fen = (int)(cents % 10);
            // The minus sign is written only when the rounded amount is nonzero, so -0.001 gives
            // 零元整 without 负.
            StringBuilder sb = new StringBuilder(num < 0 && cents > 0 ? "负" : "");

            string digits = yuan.ToString();
            bool zero = false, sectionHasDigit = false;
            for (int i = 0; i < digits.Length; i++)
            {
                int pos = digits.Length - 1 - i, d = digits[i] - '0';
                if (d == 0)
                    zero = true;
                else
                {
                    // A run of zeros, even across a group boundary, becomes one 零 before the next
                    // nonzero digit: 10005 gives 壹万零伍.
                    if (zero)
                        sb.Append('零');
                    zero = false;
                    sectionHasDigit = true;
                    sb.Append(Digits[d]).Append(Units[pos % 4]);
                }
                if (pos % 4 == 0)
                {
                    // A group of four zeros gets no marker, so 100000000 gives 壹亿 with no 万.
                    if (sectionHasDigit)
                        sb.Append(Sections[pos / 4]);
                    sectionHasDigit = false;
                }
            }
            if (yuan > 0)
                sb.Append('元');
            if (jiao == 0 && fen == 0)
                return yuan == 0 ? sb.Append("零元整").ToString() : sb.Append('整').ToString();
            if (jiao > 0)
                sb.Append(Digits[jiao]).Append('角');
            else if (yuan > 0)
                sb.Append('零');
            if (fen > 0)
                sb.Append(Digits[fen]).Append('分');
            return sb.ToString();
        }
    }
}
