using DentalLibrary.paging;
using Xunit;

public class PagingTests
{
    [Theory]
    [InlineData(3, 45, 10, 1, 5, 5, 3)]       // under 10 pages: all of them
    [InlineData(2, 200, 10, 1, 10, 20, 2)]    // near the start: 1..10
    [InlineData(10, 200, 10, 6, 15, 20, 10)]  // middle: page-4 .. page+5
    [InlineData(18, 200, 10, 11, 20, 20, 18)] // near the end: last 10 pages
    [InlineData(99, 200, 10, 11, 20, 20, 20)] // past the end: clamped to the last page
    [InlineData(0, 0, 0, 1, 0, 0, 1)]         // nothing to show
    public void TenPageWindowAroundTheCurrentPage(int pageNo, int records, int perPage,
        int first, int last, int pages, int now)
    {
        var p = new Paging();
        p.setPageNum(pageNo, records, perPage);
        Assert.Equal(new[] { first, last, pages, now },
            new[] { p.getFirstPage(), p.getLastPage(), p.getPages(), p.getPageNo() });
    }
}
