' Converts Gregorian dates to lunar dates using a built-in table of lunar new-year dates and month
' lengths. It also derives names, weekday text, greetings and festival labels from dates.
' KhToChineseDate is the core: it returns the year, a separator, a two-digit month, a separator
' and a two-digit day, with a trailing "+" for a leap month. KhToChineseDateName and KhFeastName
' both call it and read that text back by fixed character positions, so they depend on its layout
' and on the separator being one character. KHTickCount and KHDelay are a separate busy-wait timer
' that keeps the Windows Forms message loop running.
Option Explicit On

'**********************************************************************
'   文件名(File Name)   : PublicDate.vb
'   修改时间(Update)    : 2004年3月9日
'
'   日期函数(Date Function) 
'
'   1、KhToChineseDate 公历转农历
'   2、KhToChineseDateName 根据农历显示的特别名称     
'
'   3、KhTimeSayHello 根据时间显示的问候语
'   4、KhFeastName 得到传入日期对应的节假日称谓（包括农历、公历）
'
'   5、KHTickCount 获取系统从开机到现在时钟滴答数 (毫秒级)
'   6、KHDelay 系统延时 - 非强制的
'**********************************************************************
Public NotInheritable Class PublicDate

    '*************************************************************************************
    '阴历数据表：1840-2050年
    '数据格式：公历年/月/日 农历各月（含闰月）的天数（小的为29,大的是30，闰月前加+号）
    '例如：1998/01/28 30 29 29 30 29+29 30 30 29 30 30 29 30,
    '程序运行时，不再需要进行读取资料-作为常量保存到程序中
    '*************************************************************************************
    Public Shared Function KhToChineseDate(ByVal dtmDate As Date) As String
        'strYearRecord 农历年起始数据
        'yearav    天数差
        'lngMonth  农历月份序号
        'monthDays 农历月份天数
        Dim i As Long, j As Long
        Dim strLunarTable As String
        Dim strRecord As String, strYearRecord As String
        ' bIsRunMonth ends up True only when the day count runs out inside the table's "+" month.
        Dim bIsRunMonth As Boolean
        Dim strNow As String
        ' yearav has two roles. During the scan it holds the mismatch between consecutive new-year
        ' dates and the summed month lengths. Afterwards it holds the 1-based day within the lunar
        ' year, and then within the month.
        Dim yearav As Long, lngMonth As Long, monthDays As Long
        Dim strNewYearDate As String, strSeparator As String
        ' The whole table is one string of comma-terminated records with a fixed layout, so every
        ' later read uses fixed character positions: the date in columns 1-10, then
        ' three-character month tokens from column 11.
        strLunarTable = ""
        strLunarTable = strLunarTable & _
        "1840/02/03 30 29 30 29 29 30 29 30 29 30 30 30," & _
        "1841/01/23 29 30 29+30 29 29 30 29 30 29 30 29 30," & _
        "1842/02/10 30 30 29 30 29 29 30 29 30 29 30 29," & _
        "1843/01/30 30 30 30 29 30 29 29+30 29 30 29 30 29," & _
        "1844/02/18 30 30 29 30 29 30 29 30 29 30 29 30," & _
        "1845/02/07 29 30 29 30 30 29 30 29 30 29 30 29," & _
        "1846/01/27 30 29 30 29 30+29 30 29 30 30 29 30 29," & _
        "1847/02/15 30 29 29 30 29 30 29 30 30 30 29 30," & _
        "1848/02/05 29 30 29 29 30 29 30 29 30 30 30 29," & _
        "1849/01/24 30 29 30 29+29 30 29 30 29 30 29 30 30," & _
        "1850/02/12 30 29 30 29 29 30 29 29 30 30 29 30," & _
        "1851/02/01 30 30 29 30 29 29 30 29+29 30 29 30 30," & _
        "1852/02/20 30 29 30 30 29 29 30 29 30 29 29 30," & _
        "1853/02/08 30 29 30 30 29 30 29 30 29 30 29 30," & _
        "1854/01/29 29 30 29 30 29 30 30+29 30 29 30 29 30," & _
        "1855/02/17 29 29 30 29 30 30 29 30 30 29 30 29," & _
        "1856/02/06 30 29 29 30 29 30 29 30 30 30 29 30," & _
        "1857/01/26 29 30 29 29 30+29 30 29 30 29 30 30 30," & _
        "1858/02/14 29 30 29 29 30 29 29 30 30 29 30 30," & _
        "1859/02/03 30 29 30 29 29 30 29 29 30 29 30 30," & _
        "1860/01/23 30 29 30+30 29 29 30 29 29 30 29 30 30," & _
        "1861/02/10 29 30 30 29 30 29 30 29 30 29 29 30," & _
        "1862/01/30 30 29 30 29 30 30 29 30+29 30 29 29 30," & _
        "1863/02/18 29 30 30 29 30 29 30 30 29 30 29 30," & _
        "1864/02/08 29 29 30 29 30 29 30 30 29 30 30 29," & _
        "1865/01/27 30 29 29 30 29+30 29 30 30 29 30 30 29," & _
        "1866/02/15 30 29 29 30 29 29 30 30 29 30 30 30," & _
        "1867/02/05 29 30 29 29 30 29 29 30 29 30 30 30," & _
        "1868/01/25 29 30 30 29+29 30 29 29 30 29 30 30 29," & _
        "1869/02/11 30 30 30 29 29 30 29 29 30 29 30 29," & _
        "1870/01/31 30 30 30 29 30 29 30 29 29 30+29 30 29," & _
        "1871/02/19 30 30 29 30 30 29 30 29 30 29 29 30," & _
        "1872/02/09 29 30 29 30 30 29 30 29 30 30 29 30," & _
        "1873/01/29 29 29 30 29 30 29+30 30 29 30 30 29 30," & _
        "1874/02/17 29 29 30 29 30 29 30 29 30 30 30 29," & _
        "1875/02/06 30 29 29 30 29 29 30 29 30 30 30 29," & _
        "1876/01/26 30 30 29 29 30+29 29 30 29 30 30 29 30," & _
        "1877/02/13 30 30 29 29 30 29 29 30 29 30 29 30," & _
        "1878/02/02 30 30 29 30 29 30 29 29 30 29 30 29," & _
        "1879/01/22 30 30 29+30 30 29 30 29 29 30 29 30 29," & _
        "1880/02/10 30 29 30 30 29 30 30 29 30 29 29 30," & _
        "1881/01/30 29 30 29 30 29 30 30+29 30 30 29 30 29," & _
        "1882/02/18 29 30 29 30 29 30 29 30 30 29 30 30," & _
        "1883/02/08 29 29 30 29 29 30 29 30 30 30 29 30," & _
        "1884/01/28 30 29 29 30 29+29 30 29 30 30 29 30 30," & _
        "1885/02/15 30 29 29 30 29 29 30 29 30 29 30 30," & _
        "1886/02/04 30 29 30 29 30 29 29 30 29 30 29 30," & _
        "1887/01/24 30 30 29 30+29 30 29 29 30 29 30 29 30," & _
        "1888/02/12 30 29 30 30 29 30 29 29 30 29 30 29," & _
        "1889/01/31 30 29 30 30 29 30 29 30 29 30 29 30," & _
        "1890/01/21 29 30+29 30 29 30 30 29 30 29 30 29 30," & _
        "1891/02/09 29 30 29 30 29 30 29 30 30 29 30 30," & _
        "1892/01/30 29 29 30 29 29 30+29 30 30 29 30 30 30," & _
        "1893/02/17 29 29 30 29 29 30 29 30 29 30 30 30," & _
        "1894/02/06 29 30 29 30 29 29 30 29 30 29 30 30," & _
        "1895/01/26 30 29 30 29 30+29 29 30 29 30 29 30 29," & _
        "1896/02/13 30 30 30 29 30 29 29 30 29 30 29 30," & _
        "1897/02/02 29 30 30 29 30 29 30 29 30 29 30 29," & _
        "1898/01/22 30 29 30+29 30 30 29 30 29 30 29 30 29," & _
        "1899/02/10 30 29 30 29 30 29 30 30 29 30 29 30," & _
        "1900/01/31 29 30 29 29 30 29 30 30+29 30 30 29 30," & _
        "1901/02/19 29 30 29 29 30 29 30 29 30 30 30 29," & _
        "1902/02/08 30 29 30 29 29 30 29 30 29 30 30 30," & _
        "1903/01/29 29 30 29 30 29+29 30 29 29 30 30 29 30," & _
        "1904/02/16 30 30 29 30 29 29 30 29 29 30 30 29," & _
        "1905/02/04 30 30 29 30 30 29 29 30 29 30 29 30," & _
        "1906/01/25 29 30 30 29+30 29 30 29 30 29 30 29 30," & _
        "1907/02/13 29 30 29 30 29 30 30 29 30 29 30 29," & _
        "1908/02/02 30 29 29 30 30 29 30 29 30 30 29 30," & _
        "1909/01/22 29 30+29 29 30 29 30 29 30 30 30 29 30," & _
        "1910/02/10 29 30 29 29 30 29 30 29 30 30 30 29," & _
        "1911/01/30 30 29 30 29 29 30+29 29 30 30 29 30 30," & _
        "1912/02/18 30 29 30 29 29 30 29 29 30 30 29 30," & _
        "1913/02/06 30 30 29 30 29 29 30 29 29 30 29 30," & _
        "1914/01/26 30 30 29 30 29+30 29 30 29 29 30 29 30," & _
        "1915/02/14 30 29 30 30 29 30 29 30 29 30 29 29," & _
        "1916/02/03 30 30 29 30 29 30 30 29 30 29 30 29," & _
        "1917/01/23 30 29+29 30 29 30 30 29 30 30 29 30 29," & _
        "1918/02/11 30 29 29 30 29 30 29 30 30 29 30 30," & _
        "1919/02/01 29 30 29 29 30 29 29+30 30 29 30 30 30," & _
        "1920/02/20 29 30 29 29 30 29 29 30 29 30 30 30," & _
        "1921/02/08 30 29 30 29 29 30 29 29 30 29 30 30," & _
        "1922/01/28 30 29 30 30 29+29 30 29 29 30 29 30 30," & _
        "1923/02/16 29 30 30 29 30 29 30 29 29 30 29 30," & _
        "1924/02/05 29 30 30 29 30 30 29 30 29 30 29 29," & _
        "1925/01/24 30 29 30 29+30 30 29 30 30 29 30 29 30," & _
        "1926/02/13 29 29 30 29 30 29 30 30 29 30 30 29," & _
        "1927/02/02 30 29 29 30 29 30 29 30 29 30 30 30," & _
        "1928/01/23 29 30+29 29 30 29 29 30 29 30 30 30 30," & _
        "1929/02/10 29 30 29 29 30 29 29 30 29 30 30 30," & _
        "1930/01/30 29 30 30 29 29 30+29 29 30 29 30 30 29," & _
        "1931/02/17 30 30 29 30 29 30 29 29 30 29 30 29," & _
        "1932/02/06 30 30 30 29 30 29 30 29 29 30 29 30," & _
        "1933/01/26 29 30 30 29 30+30 29 30 29 30 29 29 30," & _
        "1934/02/14 29 30 29 30 30 29 30 29 30 30 29 30," & _
        "1935/02/04 29 29 30 29 30 29 30 30 29 30 30 29," & _
        "1936/01/24 30 29 29+30 29 29 30 30 29 30 30 30 29," & _
        "1937/02/11 30 29 29 30 29 29 30 29 30 30 30 29," & _
        "1938/01/31 30 30 29 29 30 29 29+30 29 30 30 29 30," & _
        "1939/02/19 30 30 29 29 30 29 29 30 29 30 29 30," & _
        "1940/02/08 30 30 29 30 29 30 29 29 30 29 30 29," & _
        "1941/01/27 30 30 29 30 30 29+30 29 29 30 29 30 29," & _
        "1942/02/15 30 29 30 30 29 30 29 30 29 30 29 30," & _
        "1943/02/05 29 30 29 30 29 30 30 29 30 29 30 29," & _
        "1944/01/25 30 29 30 29+30 29 30 29 30 30 29 30 30," & _
        "1945/02/13 29 29 30 29 29 30 29 30 30 30 29 30," & _
        "1946/02/02 30 29 29 30 29 29 30 29 30 30 29 30," & _
        "1947/01/22 30 30+29 29 30 29 29 30 29 30 29 30 30," & _
        "1948/02/10 30 29 30 29 30 29 29 30 29 30 29 30," & _
        "1949/01/29 30 29 30 30 29 30 29+29 30 29 30 29 30," & _
        "1950/02/17 29 30 30 29 30 30 29 29 30 29 30 29," & _
        "1951/02/06 30 29 30 30 29 30 29 30 29 30 29 30," & _
        "1952/01/27 29 30 29 30 29+30 29 30 30 29 30 29 30," & _
        "1953/02/14 29 30 29 29 30 30 29 30 30 29 30 29," & _
        "1954/02/03 30 29 30 29 29 30 29 30 30 29 30 30," & _
        "1955/01/24 29 30 29+30 29 29 30 29 30 29 30 30 30," & _
        "1956/02/12 29 30 29 30 29 29 30 29 30 29 30 30," & _
        "1957/01/31 30 29 30 29 30 29 29 30+29 30 29 30 29," & _
        "1958/02/18 30 30 30 29 30 29 29 30 29 30 29 30," & _
        "1959/02/08 29 30 30 29 30 29 30 29 30 29 30 29," & _
        "1960/01/28 30 29 30 29 30 30+29 30 29 30 29 30 29," & _
        "1961/02/15 30 29 30 29 30 29 30 30 29 30 29 30," & _
        "1962/02/05 29 30 29 29 30 29 30 30 29 30 30 29," & _
        "1963/01/25 30 29 30 29+29 30 29 30 29 30 30 30 29," & _
        "1964/02/13 30 29 30 29 29 30 29 30 29 30 30 30," & _
        "1965/02/02 29 30 29 30 29 29 30 29 29 30 30 29," & _
        "1966/01/21 30 30 30+29 30 29 29 30 29 29 30 30 29," & _
        "1967/02/09 30 30 29 30 30 29 29 30 29 30 29 30," & _
        "1968/01/30 29 30 29 30 30 29 30+29 30 29 30 29 30," & _
        "1969/02/17 29 30 29 30 29 30 30 29 30 29 30 29," & _
        "1970/02/06 30 29 29 30 29 30 30 29 30 30 29 30," & _
        "1971/01/27 29 30 29 29 30+29 30 29 30 30 30 29 30," & _
        "1972/02/15 29 30 29 29 30 29 30 29 30 30 29 30," & _
        "1973/02/03 30 29 30 29 29 30 29 29 30 30 29 30," & _
        "1974/01/23 30 30 29 30+29 29 30 29 29 30 30 29 30," & _
        "1975/02/11 30 30 29 30 29 29 30 29 29 30 29 30," & _
        "1976/01/31 30 30 29 30 29 30 29 30+29 29 30 29 30," & _
        "1977/02/18 30 29 30 30 29 30 29 30 29 30 29 29," & _
        "1978/02/07 30 29 30 30 29 30 30 29 30 29 30 29," & _
        "1979/01/28 30 29 29 30 29 30+30 29 30 30 29 30 29," & _
        "1980/02/16 30 29 29 30 29 30 29 30 30 29 30 30," & _
        "1981/02/05 29 30 29 29 30 29 29 30 30 29 30 30," & _
        "1982/01/25 30 29 30 29+29 30 29 29 30 29 30 30 30," & _
        "1983/02/13 30 29 30 29 29 30 29 29 30 29 30 30," & _
        "1984/02/02 30 29 30 30 29 29 30 29 29 30+29 30 30," & _
        "1985/02/20 29 30 30 29 30 29 30 29 29 30 29 30," & _
        "1986/02/09 29 30 30 29 30 30 29 30 29 30 29 29," & _
        "1987/01/29 30 29 30 29 30 30+29 30 30 29 30 29 29," & _
        "1988/02/17 30 29 30 29 30 29 30 30 29 30 30 29," & _
        "1989/02/06 30 29 29 30 29 30 29 30 29 30 30 30," & _
        "1990/01/27 29 30 29 29 30+29 29 30 29 30 30 30 30," & _
        "1991/02/15 29 30 29 29 30 29 29 30 29 30 30 30," & _
        "1992/02/04 29 30 30 29 29 30 29 29 30 29 30 30," & _
        "1993/01/23 29 30 30+29 30 29 30 29 29 30 29 30 29," & _
        "1994/02/10 30 30 30 29 30 29 30 29 29 30 29 30," & _
        "1995/01/31 29 30 30 29 30 29 30 30+29 29 30 29 30," & _
        "1996/02/19 29 30 29 30 30 29 30 29 30 30 29 29," & _
        "1997/02/07 30 29 30 29 30 29 30 30 29 30 30 29," & _
        "1998/01/28 30 29 29 30 29+29 30 30 29 30 30 29 30," & _
        "1999/02/16 30 29 29 30 29 29 30 29 30 30 30 29," & _
        "2000/02/05 30 30 29 29 30 29 29 30 29 30 30 29," & _
        "2001/01/24 30 30 29 30+29 30 29 29 30 29 30 29 30," & _
        "2002/02/12 30 30 29 30 29 30 29 29 30 29 30 29," & _
        "2003/02/01 30 30 29 30 30 29 30 29 29 30 29 30," & _
        "2004/01/22 29 30+29 30 30 29 30 29 30 29 30 29 30," & _
        "2005/02/09 29 30 29 30 29 30 30 29 30 29 30 29," & _
        "2006/01/29 30 29 30 29 30 29 30+29 30 30 29 30 30," & _
        "2007/02/18 29 29 30 29 29 30 29 30 30 30 29 30," & _
        "2008/02/07 30 29 29 30 29 29 30 29 30 30 29 30," & _
        "2009/01/26 30 30 29 29 30+29 29 30 29 30 29 30 30," & _
        "2010/02/14 30 29 30 29 30 29 29 30 29 30 29 30," & _
        "2011/02/03 30 29 30 30 29 30 29 29 30 29 30 29," & _
        "2012/01/23 30 29 30 30+29 30 29 30 29 30 29 30 29," & _
        "2013/02/10 30 29 30 29 30 30 29 30 29 30 29 30," & _
        "2014/01/31 29 30 29 30 29 30 29 30 30+29 30 29 30," & _
        "2015/02/19 29 30 29 29 30 29 30 30 30 29 30 29," & _
        "2016/02/08 30 29 30 29 29 30 29 30 30 29 30 30," & _
        "2017/01/28 29 30 29 30 29 29+30 29 30 29 30 30 30," & _
        "2018/02/16 29 30 29 30 29 29 30 29 30 29 30 30," & _
        "2019/02/05 30 29 30 29 30 29 29 30 29 29 30 30," & _
        "2020/01/25 29 30 30 30+29 30 29 29 30 29 30 29 30," & _
        "2021/02/12 29 30 30 29 30 29 30 29 30 29 30 29," & _
        "2022/02/01 30 29 30 29 30 30 29 30 29 30 29 30," & _
        "2023/01/22 29 30+29 29 30 30 29 30 30 29 30 29 30," & _
        "2024/02/10 29 30 29 29 30 29 30 30 29 30 30 29," & _
        "2025/01/29 30 29 30 29 29 30+29 30 29 30 30 30 29," & _
        "2026/02/17 30 29 30 29 29 30 29 29 30 30 30 29," & _
        "2027/02/06 30 30 29 30 29 29 30 29 29 30 30 29," & _
        "2028/01/26 30 30 30 29 30+29 29 30 29 29 30 30 29," & _
        "2029/02/13 30 30 29 30 29 30 29 30 29 29 30 30," & _
        "2030/02/03 29 30 29 30 30 29 30 29 30 29 30 29," & _
        "2031/01/23 29 30 30+29 30 29 30 30 29 30 29 30 29," & _
        "2032/02/11 30 29 29 30 29 30 30 29 30 30 29 30," & _
        "2033/01/31 29 30 29 29 30 29 30 29 30 30 30+29 30," & _
        "2034/02/19 29 30 29 29 30 29 30 29 30 30 29 30," & _
        "2035/02/08 30 29 30 29 29 30 29 29 30 30 29 30," & _
        "2036/01/28 30 30 29 30 29 29+30 29 29 30 29 30 30," & _
        "2037/02/15 30 30 29 30 29 29 30 29 29 30 29 30," & _
        "2038/02/04 30 30 29 30 29 30 29 30 29 29 30 29," & _
        "2039/01/24 30 30 29 30 30+29 30 29 30 29 30 29 29," & _
        "2040/02/12 30 29 30 30 29 30 29 30 30 29 30 29," & _
        "2041/02/01 29 30 29 30 29 30 30 29 30 30 29 30," & _
        "2042/01/22 29 30+29 29 30 29 30 29 30 30 29 30 30," & _
        "2043/02/10 29 30 29 29 30 29 29 30 30 29 30 30," & _
        "2044/01/30 30 29 30 29 29 30 29+29 30 29 30 30 30," & _
        "2045/02/17 30 29 30 29 29 30 29 29 30 29 30 30," & _
        "2046/02/06 30 29 30 29 30 29 30 29 29 30 29 30," & _
        "2047/01/26 30 29 30 30 29+30 29 30 29 29 30 29 30," & _
        "2048/02/14 29 30 30 29 30 30 29 30 29 29 30 29," & _
        "2049/02/02 30 29 30 29 30 30 29 30 30 29 30 29," & _
        "2050/01/23 29 30 29+30 29 30 29 30 30 29 30 30 29,"
        '*******************************************************************************
        Dim StrResult As String = ""
        ' Dates outside 1841-2049 show a message box and return the empty string instead of
        ' raising an error, so callers receive "" in that case.
        If Year(dtmDate) < 1841 Or Year(dtmDate) > 2049 Then
            MessageBox.Show("年份超出1841-2049年", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            'strYearRecord为农历年起始数据
            For i = 1 To Len(strLunarTable)
                ' The test always reads the first four characters of the table, not position i.
                ' When the table starts with 1840, the loop leaves at once with i at 1, and the
                ' scan below starts at the first character.
                If Val(Mid(strLunarTable, 1, 4)) = 1840 Then Exit For   '找到1840年起始位置
            Next
            strRecord = ""  '存放读取的临时数据
            ' Reusing i as the start value continues from the position found above, and each pass
            ' handles one character.
            For i = i To Len(strLunarTable)  '从起始位置开始找阴历起始日期
                If Mid(strLunarTable, i, 1) <> "," Then strRecord = strRecord & Mid(strLunarTable, i, 1)
                ' A record is complete at a comma or at the last character, and only if something
                ' was collected, so consecutive commas do not produce empty records.
                If Len(strRecord) > 0 And (Mid(strLunarTable, i, 1) = "," Or i = Len(strLunarTable)) Then  '如果i达到结尾，则得到结尾的阴历日期
                    ' strYearRecord is Nothing for the first record, and Len(Nothing) is 0, so the
                    ' first record is not checked against a predecessor.
                    If Len(strYearRecord) > 0 Then
                        '与上一年数据前后衔接，计算天数的差数
                        yearav = -(DateDiff(DateInterval.Day, DateSerial(Val(Mid(strYearRecord, 1, 4)), Val(Mid(strYearRecord, 6, 2)), Val(Mid(strYearRecord, 9, 2))), _
                                   DateSerial(Val(Mid(strRecord, 1, 4)), Val(Mid(strRecord, 6, 2)), Val(Mid(strRecord, 9, 2)))))
                        ' Tokens are three characters wide, so stepping by 3 from column 11 visits
                        ' every month length, including the leap month.
                        For j = 11 To Len(strYearRecord) Step 3
                            yearav = yearav + Math.Abs(Val(Mid(strYearRecord, j, 3)))
                        Next
                        ' Zero means the previous year's months exactly fill the gap up to this
                        ' record's new-year date. Otherwise a warning is shown, but the scan
                        ' carries on.
                        If yearav <> 0 Then    '如果天数不符，则发出警告
                            MessageBox.Show("阴历" & Mid(strYearRecord, 1, 4) & "年各月份总天数与全年总天数有差数(" & _
                            IIf(yearav > 0, "多", "小") & LTrim(Str(Math.Abs(yearav))) & "天)", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                    End If
                    strNewYearDate = Mid(strRecord, 1, 10)  '存放读取的临时数据的阴历起始日期
                    ' Both sides are fixed-width yyyy/MM/dd, so text order is date order. Str
                    ' puts a leading space on positive numbers, and Right keeps only the
                    ' padded digits: Str(100 + 3) is " 103" and Right(..., 2) is "03". The
                    ' loop stops at the first record that starts after the date, which leaves
                    ' strYearRecord on the lunar year containing it.
                    If StrComp(strNewYearDate, Right(Str(10000 + Year(dtmDate)), 4) _
                    & "/" & Right(Str(100 + Month(dtmDate)), 2) & "/" _
                    & Right(Str(100 + dtmDate.Day), 2), CompareMethod.Text) > 0 Then Exit For  '如果起始日期大于输入的公历日期则exit for
                    ' Only records that start on or before the date reach this line, so when the
                    ' loop exits, strYearRecord holds the latest such year.
                    strYearRecord = strRecord  '阴历起始日期赋值
                    strRecord = ""
                End If
            Next
            ' The +1 makes the count 1-based, so the lunar new-year day itself is day 1 of month
            ' 1. Example: 1998/01/28 differs by 0 from its record, giving yearav 1.
            yearav = DateDiff(DateInterval.Day, DateSerial(Val(Mid(strYearRecord, 1, 4)), Val(Mid(strYearRecord, 6, 2)), Val(Mid(strYearRecord, 9, 2))), dtmDate) + 1 '得到具体差数
            lngMonth = 0
            ' Month tokens are three characters each, starting at position 11: a space or "+"
            ' followed by two digits. A "+" token is the leap month. It does not advance
            ' lngMonth, so it keeps the number of the month before it and sets bIsRunMonth.
            ' Example for 1998 with yearav 150: subtracting 30, 29, 29, 30 and 29 leaves 3.
            ' The next token is "+29", so the result is leap month 5, day 3.
            For i = 11 To Len(strYearRecord) Step 3
                ' Val skips the leading space and reads "+29" as 29, so monthDays is the plain
                ' length, 29 or 30, for leap and ordinary months alike.
                monthDays = Val(Mid(strYearRecord, i, 3))
                If Mid(strYearRecord, i, 1) = "+" Then
                    bIsRunMonth = True
                Else
                    bIsRunMonth = False
                    lngMonth = lngMonth + 1
                End If
                ' lngMonth and bIsRunMonth describe the month where the loop stops. bIsRunMonth
                ' is reset on every token, so an earlier leap month does not mark a later
                ' date.
                If yearav <= monthDays Then Exit For
                ' When the loop stops, yearav is the day within the month, from 1 up to that
                ' month's length.
                yearav = yearav - monthDays
            Next
            ' The separator is taken from the default text form of the current time, so it follows
            ' the machine's date format. For example, it is "-" when Now prints as 2004-3-9 and
            ' "/" when it prints as 2004/3/9.
            strNow = CStr(Now)
            '查找日期中间分割字符，目前一般为"-"
            For i = 0 To Len(strNow)
                ' Digits are skipped, and the first other character, normally the one right after
                ' the year, becomes the separator.
                If "0123456789".IndexOf(strNow.Substring(i, 1)) < 0 Then
                    strSeparator = strNow.Substring(i, 1)
                    Exit For
                End If
            Next i
            ' The month and day are zero-padded to two digits with the same Str/Right step as the
            ' comparison above. Example: 1998 leap month 5, day 3, with a "-" separator gives
            ' "1998-05-03+".
            StrResult += Mid(strYearRecord, 1, 4) & strSeparator & _
                                Right(Str(100 + lngMonth), 2) & strSeparator & _
                                Right(Str(100 + yearav), 2) & IIf(bIsRunMonth, "+", "")
        End If
        ' StrResult is still empty here when the year was out of range.
        Return StrResult

    End Function

    ''' <summary>
    ''' Builds a name from the lunar date: stem and branch year, zodiac animal in brackets, optional
    ''' leap marker, month name and day name. It reads year, month and day at character positions 0,
    ''' 5 and 8, which matches KhToChineseDate's output only when the separator is one character.
    ''' </summary>
    Public Shared Function KhToChineseDateName(ByVal dtmDate As Date) As String
        Dim strLunarDate As String
        ' These are declared without As, so under Option Strict off they are Object holding the
        ' Double that Val returns. The arithmetic and the KhSubstr calls below convert them
        ' implicitly.
        Dim cMonth, cYear, cDay '查询当日起显示农历的月，年，日
        strLunarDate = KhToChineseDate(dtmDate)
        cYear = Val(strLunarDate.Substring(0, 4))
        cMonth = Val(strLunarDate.Substring(5, 2))
        cDay = Val(strLunarDate.Substring(8, 2))

        Dim strDateName As String = "农历"
        ' The stem index is (year - 4) Mod 10 and the branch index is (year - 4) Mod 12. For 2004,
        ' the base is 2000, giving index 0, 甲, and index 8, 申, so the text is 甲申年.
        strDateName = strDateName & "甲乙丙丁戊己庚辛壬癸".Substring((cYear - 4) Mod 10, 1)
        strDateName = strDateName & "子丑寅卯辰巳午未申酉戌亥".Substring((cYear - 4) Mod 12, 1) & "年"
        ' The animal string starts at 龙, so it uses (year - 8) Mod 12. For 2004 that is 1996 Mod
        ' 12 = 4, which is 猴 and agrees with 申.
        strDateName = strDateName & "(" & "龙蛇马羊猴鸡狗猪鼠牛虎兔".Substring((cYear - 8) Mod 12, 1) & ")"
        ' A length above 10 means KhToChineseDate appended its "+" leap marker.
        If strLunarDate.Length > 10 Then
            strDateName = strDateName & "闰"
        End If
        ' strValue is filled by reference in each KhSubstr call and is reused for both the month
        ' name and the day name.
        Dim strValue As String = Nothing
        ' The lunar month number is passed as the position in the twelve comma-separated month
        ' names.
        PublicString.KhSubstr("正月,二月,三月,四月,五月,六月,七月,八月,九月,十月,冬月,腊月", ",", strValue, cMonth)
        strDateName += strValue
        ' The day list has thirty entries, matching the 29- and 30-day months in the table.
        PublicString.KhSubstr("初一,初二,初三,初四,初五,初六,初七,初八,初九,初十,十一,十二,十三,十四,十五,十六,十七,十八,十九,二十,廿一,廿二,廿三,廿四,廿五,廿六,廿七,廿八,廿九,三十", ",", strValue, cDay)
        strDateName += strValue
        Return strDateName
    End Function

    ''' <summary>
    ''' Weekday counts Sunday as 1 by default, so Sunday maps to the first character, 日, and
    ''' Saturday to 六.
    ''' </summary>
    Public Shared Function KhToChineseWeekDayName(ByVal dDate As Date) As String
        Return "星期" & Mid("日一二三四五六", Weekday(dDate), 1)
    End Function

    '*************************************************************************************************
    '   根据时间显示的问候语
    '   =====================================================
    Public Shared Function KhTimeSayHello(ByVal dtmTime As Date) As String
        Dim lngHour As Integer
        ' Hour returns 0 through 23 for any Date.
        lngHour = Hour(dtmTime)

        ' Cases are tested in order, so each bound acts as an exclusive upper limit: hours 0-5,
        ' 6-11, 12-17, 18-21 and 22-23 each get their own greeting. Example: 17 is not below 12
        ' but is below 18, giving 下午好.
        Select Case lngHour
            Case Is < 6
                Return "清晨好"
            Case Is < 12
                Return "早上好"
            Case Is < 18
                Return "下午好"
            Case Is < 22
                Return "晚上好"
            Case Is < 24
                Return "深夜好"
            Case Else
                Return ""
        End Select

    End Function

    '=================================================================================
    '   阴历节假日代码表
    '=================================================================================
    '判断代码应为：如果是阴历则为MM/DD,阳历WE-表示：公历某月最后一个星期日
    '例：如果是阴历（农历）则为M08/15 中秋节,　如果是阳历则为S10/01 国庆节,
    '=================================================================================
    Public Shared Function KhFeastName(ByVal dtmDate As Date) As String

        ' Collects every solar and lunar festival that falls on the date, joined with commas, and
        ' returns an empty string when none match.
        Dim strLunarDate As String
        Dim intLoopIndex As Integer
        Dim intValue1 As Long
        Dim intValue2 As Long
        Dim strValue1 As String = Nothing
        Dim strValue3 As String
        Dim strYearMonthDay As String '公历当年的年月日：1995/09/10

        '*****************************
        '阳历节日的日、月、周
        '*****************************
        Dim strFeastSolar As String = _
                                "S01/01 元旦节," & _
                                "S02/14 情人节," & _
                                "S03/08 妇女节," & _
                                "S04/05 清明节," & _
                                "S05/01 劳动节," & _
                                "S05/W2 母亲节," & _
                                "S06/01 儿童节," & _
                                "S06/W3 父亲节," & _
                                "S07/01 建党节," & _
                                "S08/01 建军节," & _
                                "S09/10 教师节," & _
                                "S10/01 国庆节," & _
                                "S12/25 圣诞节,"
        '*****************************
        '阴历节日的月、日
        '*****************************
        Dim strFeastLunar As String = _
                                "M01/01 春  节," & _
                                "M01/15 元宵节," & _
                                "M05/05 端午节," & _
                                "M08/15 中秋节," & _
                                "M09/09 重阳节,"

        ' Builds the Gregorian date as fixed-width yyyy/MM/dd, so characters 6-10 give MM/DD to
        ' compare with columns 2-6 of each entry.
        strYearMonthDay = Right(Str(10000 + Year(dtmDate)), 4) & _
                                "/" & Right(Str(100 + Month(dtmDate)), 2) & _
                                "/" & Right(Str(100 + dtmDate.Day), 2)


        strLunarDate = KhToChineseDate(dtmDate)
        ' Assigning to the function name sets the return value. The loop appends to it, so it must
        ' start empty.
        KhFeastName = ""
        intLoopIndex = 0

        Do
            intLoopIndex = intLoopIndex + 1
            ' Both lists end in a comma, so joining them keeps a single comma-separated list. The
            ' loop walks it by 1-based position, starting at 1, and stops when KhSubstr returns
            ' False.
            If PublicString.KhSubstr(strFeastSolar & strFeastLunar, ",", strValue1, intLoopIndex) = False Then Exit Do

            ' Empty entries, such as the text after the final comma, are skipped.
            If Len(strValue1) > 0 Then

                '根据S05/WE形式的公历日期显示节假日，按星期日计算
                If Mid(strValue1, 1, 1) = "S" And Mid(strValue1, 5, 1) = "W" Then
                    strValue3 = Mid(strValue1, 6, 1)
                    If strValue3 = "F" Then    'F-代表本月第一个星期日
                        intValue1 = 1
                    ElseIf strValue3 = "E" Then    'E-代表本月最后一个星期日
                        ' E starts at 7, more Sundays than any month holds, so the loop below
                        ' advances until no further Sunday fits, leaving the last one.
                        intValue1 = 7
                    ElseIf strValue3 <= "5" Then    '数字表示本月第几个星期日
                        intValue1 = Val(Mid(strValue1, 6, 1))
                    End If

                    ' This gives the day of the month of the first Sunday. Weekday is 1 for
                    ' Sunday, so a month starting on Sunday gives 7 - (1 + 5) Mod 7 = 1, and one
                    ' starting on Monday gives 7 - 7 Mod 7 = 7.
                    intValue2 = 7 - (Weekday(DateSerial(Val(Mid(strYearMonthDay, 1, 4)), Val(Mid(strValue1, 2, 2)), 1)) + 5) Mod 7

                    ' The month's last day is the first of the next month minus one day. Each pass
                    ' moves one week later and uses up one count, and it stops early if the next
                    ' Sunday would pass the month end. Example: May 2004 starts on a Saturday, so
                    ' the first Sunday is the 2nd, and W2 moves once to the 9th.
                    Do While intValue1 > 1 And intValue2 + 7 <= DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, DateSerial(Val(Mid(strYearMonthDay, 1, 4)), Val(Mid(strValue1, 2, 2)), 1))).Day
                        intValue1 = intValue1 - 1
                        intValue2 = intValue2 + 7
                    Loop
                    ' The entry is rewritten as an ordinary dated entry, for example "S05/09 母亲节",
                    ' so the plain date match below handles it.
                    strValue1 = Mid(strValue1, 1, 4) & Right(Str(100 + intValue2), 2) & Mid(strValue1, 7)
                End If

                ' Columns 2-6 of the entry hold MM/DD and are compared with the same part of the
                ' Gregorian date. The festival name starts at column 8 and is trimmed, and several
                ' matches are joined with commas.
                If Mid(strValue1, 1, 1) = "S" And StrComp(Mid(strValue1, 2, 5), Mid(strYearMonthDay, 6, 5), CompareMethod.Text) = 0 Then
                    KhFeastName = KhFeastName & IIf(Len(KhFeastName) = 0, "", ",") & Trim(Mid(strValue1, 8))
                End If

                '顺序查找包含在当前农历中的"M03/05"节日
                If Mid(strValue1, 1, 1) = "M" And StrComp(Mid(strValue1, 2, 5), Replace(Mid(strLunarDate, 6, 5), Mid(strLunarDate, 5, 1), "/"), CompareMethod.Text) = 0 Then
                    ' A trailing "+" marks a leap month, so a leap month with the same number and
                    ' day gets no lunar festival.
                    If Right(strLunarDate, 1) <> "+" Then
                        KhFeastName = KhFeastName & IIf(Len(KhFeastName) = 0, "", ",") & Trim(Mid(strValue1, 8))
                    End If
                End If
            End If

        Loop

    End Function

    '=================================================================================
    '   系统时钟函数定义：
    '   KHTickCount 获取系统从开机到现在时钟滴答数 (毫秒级)
    '   =====================================================
    Public Shared Function KHTickCount() As Integer

        ' Environment.TickCount is the number of milliseconds since the system started, held as a
        ' signed 32-bit value that wraps around after about 24.9 days of uptime.
        KHTickCount = System.Environment.TickCount

    End Function

    ''' <summary>
    ''' Waits at least intMillisecond milliseconds by polling the tick count. Zero or negative
    ''' values return at once.
    ''' </summary>
    Public Shared Sub KHDelay(ByVal intMillisecond As Integer)
        Dim intStartTickCount As Integer

        ' The start tick is read once, and elapsed time is always measured as the difference from
        ' it.
        intStartTickCount = PublicDate.KHTickCount()
        Do While PublicDate.KHTickCount() - intStartTickCount < intMillisecond
            ' DoEvents processes pending window messages on each pass, so the UI keeps responding
            ' and event handlers can run during the wait. The loop keeps using CPU the whole time.
            System.Windows.Forms.Application.DoEvents()
        Loop
    End Sub

End Class ' class
