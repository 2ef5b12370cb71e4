/*
 * Works out a pager window of at most ten page numbers around the current page. setPageNum clamps
 * its inputs, derives the total page count, and then sets the first and last page of the window.
 * The getters only read those results, so setPageNum must run first; until then all four values
 * are 1.
 */
namespace DentalLibrary.paging
{
    /**
     * @desc 分页
     * 
     */
    public  class Paging
    {
        private int firstPage = 1;    //显示的第一页
        private int lastPage = 1;     //显示的最后一页
        private int pages = 1;        //总共的页数
        private int pageNow = 1;      //目前页

        public Paging()
        {
        }

        /**
         * 得到第一页，最后一页，总共页数,目前页数
         * 页数总数少于10页时：firstPage=1 lastPage=末尾页
         * 当前页面 < 5 时：firstPage=1 lastPage=10
         * 当前页面 > 4 且当前页面<末尾页-4时
         * @param pageNo 传入进来的页数
         * @param recordsCount 总记录个数
         * @param eachRecords 每页显示条数
         */
        public void setPageNum(int pageNo, int recordsCount, int eachRecords)
        {
            int Pages = 0;            //总共的页数
            // Bad input is corrected rather than rejected: a page below 1 becomes 1, a negative
            // record count becomes 0, and a page size of zero or less becomes 10.
            if (pageNo <= 0)
            {
                pageNo = 1;
            }
            if (recordsCount < 0)
            {
                recordsCount = 0;
            }
            if (eachRecords <= 0)
            {
                eachRecords = 10;
            }
            // Rounds the page count up. For example, 25 records at 10 per page give 3 pages, 20
            // give 2, and 0 records give 0 pages.
            if ((recordsCount % eachRecords) > 0)
            {
                Pages = recordsCount / eachRecords + 1;
            }
            else
            {
                Pages = (recordsCount / eachRecords);
            }
            this.pages = Pages;
            if (pageNo > Pages)
            {
                pageNo = Pages;
            }
            this.pageNow = pageNo;

            // With zero records, pageNo was pulled down to 0 above. pageNow is reset to 1 here,
            // while pages stays 0 and lastPage below becomes 0.
            if (pageNow <= 0)
            {
                pageNow = 1;
            }
            //页数总数少于10页时：firstPage=1 lastPage=末尾页
            if (Pages < 10)
            {
                firstPage = 1;
                lastPage = Pages;
            }
            else
            {
                //总页数>=10时：
                //当前页面小于5：firstPage=1 lastPage=10
                if (pageNo - 4 < 1)
                {
                    firstPage = 1;
                    // Here pageNo is at most 4 and Pages is at least 10, so the window is always
                    // pages 1 to 10.
                    lastPage = pageNo + 5 > Pages ? Pages : 10;
                }
                else
                {
                    //当前页面大于于4
                    firstPage = pageNo - 4;
                    //且总页数>=10,firstPageNO大于末尾页-10
                    if ((pageNo + 5) > Pages)
                    {
                        // Near the end, the window is pinned to the last ten pages. For example,
                        // page 28 of 30 gives 21 to 30.
                        lastPage = Pages;
                        firstPage = lastPage - 9;
                    }
                    else
                    {
                        // Otherwise the window runs from four pages before to five pages after.
                        // For example, page 20 of 30 gives 16 to 25.
                        lastPage = pageNo + 5;
                    }
                }    
            }
        }

        /**
         * 返回第一页
         * @return fristpage
         */
        public int getFirstPage()
        {
            return firstPage;
        }

        /**
         * 返回最后一页
         * @return lastPage
         */
        public int getLastPage()
        {
            return lastPage;
        }
        /**
         * 返回总共的页数
         * @return pages
         */
        public int getPages()
        {
            return pages;
        }

        /**
         * 返回页数
         * @return pageNo
         */
        public int getPageNo()
        {
            return pageNow;
        }
    }
}
