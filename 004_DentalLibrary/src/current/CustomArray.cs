/*
 * Provides static helpers for strings holding items split by a one-character separator, and for
 * arrays of such items. Each helper splits its input and compares the parts with string equality
 * in nested loops. The helpers keep no state, and the private constructor means the class is used
 * only through its static methods.
 */
using System;

namespace DentalLibrary.current
{
    /**
     * 常用处理数据的类
     *
     */
    public class CustomArray
    {
        private CustomArray() 
        {
        }

        /**
         * 去掉字符串中重复了多次的子字符串sign,只留下一个子字符串
         * @param str 字符串
         * @param sign 子字符串
         * @return 去掉重复以后的字符串
         */
        public static String filterMultiple(String str, char sign) 
        {
            String[] arr = str.Split(sign);
            // A string that contains no separator is returned unchanged.
            if (arr.Length <= 1) 
            {
                return str;
            }
            String newStr = "";
            bool flag = false;
            for (int i = 0; i < arr.Length; i++) 
            {
                flag = false;
                // Only positions after i are scanned, so an item is dropped when it appears again
                // later and its last occurrence survives. For example, "a,b,a,c" split on ','
                // gives "b,a,c".
                for (int j = i; j < arr.Length - 1; j++) 
                {
                    if (arr[(j + 1)] == arr[i]) 
                    {
                        flag = true;
                        break;
                    }
                }
                if (!flag) 
                {
                    newStr = newStr == "" ? arr[i] : newStr + sign.ToString() + arr[i];
                }
            }
            return newStr;
        }

        /**
         * 判断字符串数组strArr2是否包含strArr1所有的内容，即strArr2等于strArr1
         * @param strArr1
         * @param strArr2
         * @return true/false
         */
        public static bool isContainsAllTheSame(String[] strArr1, String[] strArr2) 
        {
            bool isEqulas = false;
            // Arrays of different lengths return false at once, so the nested scan runs only when
            // the counts match.
            if (strArr1.Length != strArr2.Length) 
            {
                return false;
            }
            for (int i = 0; i < strArr1.Length; i++) 
            {
                isEqulas = false;
                for (int j = 0; j < strArr2.Length; j++) 
                {
                    if (strArr2[j] == strArr1[i]) 
                    {
                        isEqulas = true;
                    }
                }
                // Stops at the first item of strArr1 that has no match, and that false flag
                // becomes the result.
                if (!isEqulas) 
                {
                    break;
                }
            }
            return isEqulas;
        }

        /**
         * 得到baseStr比beCheckedStr少的内容
         * @param baseStr 标准字符串
         * @param beCheckedStr 被检查的字符串
         * @param sign 分隔的标记
         * @return 返回 baseStr 比 beCheckedStr 少的内容
         */
        public static String getNotContains(String baseStr, String beCheckedStr, char sign) 
        {
            // Each base item is kept when no checked item equals it, and kept items are rejoined
            // with the same separator. For example, base "a,b,c" checked against "b" gives "a,c".
            String[] baseArr = baseStr.Split(sign);
            String[] beCheckedArr = beCheckedStr.Split(sign);

            bool isMissing = true;
            String newStr = "";

            for (int i = 0; i < baseArr.Length; i++) 
            {
                isMissing = true;
                for (int j = 0; j < beCheckedArr.Length; j++) 
                {
                    if (beCheckedArr[j] == (baseArr[i])) 
                    {
                        isMissing = false;
                        break;
                    }
                }
                if (isMissing) 
                {
                    newStr = newStr == "" ? baseArr[i] : newStr + sign.ToString() + baseArr[i];
                }
            }
            return newStr;
        }
    }
}
