' KhSubstr keeps one process-wide "next item" counter, so these tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The jobs of PublicDate: lunar date text, weekday, greeting and festivals (zh-CN culture, as CI runs).
Public Class PublicDateTests

    <Fact>
    Public Sub KhToChineseDate_gives_the_lunar_date_and_marks_a_leap_month()
        Assert.Equal("2024/01/01", PublicDate.KhToChineseDate(#2/10/2024#))
        Assert.Equal("2023/12/30", PublicDate.KhToChineseDate(#2/9/2024#))
        Assert.Equal("2023/02/01+", PublicDate.KhToChineseDate(#3/22/2023#))
        Assert.Equal("2001/08/15", PublicDate.KhToChineseDate(#10/1/2001#))
    End Sub

    <Fact>
    Public Sub KhToChineseDateName_names_year_zodiac_month_and_day()
        Assert.Equal("农历甲辰年(龙)正月初一", PublicDate.KhToChineseDateName(#2/10/2024#))
        Assert.Equal("农历甲辰年(龙)二月初一", PublicDate.KhToChineseDateName(#3/10/2024#))
        Assert.Equal("农历癸卯年(兔)腊月三十", PublicDate.KhToChineseDateName(#2/9/2024#))
        Assert.Equal("农历癸卯年(兔)闰二月初一", PublicDate.KhToChineseDateName(#3/22/2023#))
        Assert.Equal("农历甲辰年(龙)冬月廿五", PublicDate.KhToChineseDateName(#12/25/2024#))
    End Sub

    <Fact>
    Public Sub Weekday_name_and_greeting_follow_the_day_and_hour()
        Assert.Equal("星期六", PublicDate.KhToChineseWeekDayName(#2/10/2024#))
        Assert.Equal("星期日", PublicDate.KhToChineseWeekDayName(#2/11/2024#))
        Assert.Equal("清晨好", PublicDate.KhTimeSayHello(#5:59:00 AM#))
        Assert.Equal("早上好", PublicDate.KhTimeSayHello(#6:00:00 AM#))
        Assert.Equal("下午好", PublicDate.KhTimeSayHello(#12:00:00 PM#))
        Assert.Equal("晚上好", PublicDate.KhTimeSayHello(#9:59:00 PM#))
        Assert.Equal("深夜好", PublicDate.KhTimeSayHello(#10:00:00 PM#))
    End Sub

    <Fact>
    Public Sub KhFeastName_finds_solar_Sunday_rule_and_lunar_festivals()
        Assert.Equal("元旦节", PublicDate.KhFeastName(#1/1/2024#))
        Assert.Equal("圣诞节", PublicDate.KhFeastName(#12/25/2024#))
        Assert.Equal("", PublicDate.KhFeastName(#12/26/2024#))
        ' Mother's Day is the second Sunday of May, Father's Day the third Sunday of June.
        Assert.Equal("母亲节", PublicDate.KhFeastName(#5/12/2024#))
        Assert.Equal("父亲节", PublicDate.KhFeastName(#6/16/2024#))
        Assert.Equal("", PublicDate.KhFeastName(#5/26/2024#))
        Assert.Equal("", PublicDate.KhFeastName(#6/2/2024#))
        Assert.Equal("春  节", PublicDate.KhFeastName(#2/10/2024#))
        ' Solar names come before lunar ones.
        Assert.Equal("国庆节,中秋节", PublicDate.KhFeastName(#10/1/2001#))
        ' A lunar festival is not repeated in the leap copy of its month (2009 had a leap fifth month).
        Assert.Equal("端午节", PublicDate.KhFeastName(#5/28/2009#))
        Assert.Equal("", PublicDate.KhFeastName(#6/27/2009#))
    End Sub

End Class
