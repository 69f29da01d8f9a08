Imports DrabeTo
Namespace Global.aaa
Partial Friend Class ado
    ''' <summary>
    ''' Shared cache of texts, indexed by entry number and read by every accessor below. It must be
    ''' allocated before any accessor runs, or indexing it throws a NullReferenceException. Its
    ''' upper bound must reach at least 2178, the highest index read here, or an
    ''' IndexOutOfRangeException follows. Being Shared, one array serves the whole process.
    ''' </summary>
    Friend Shared efr() As String

    ''' <summary>
    ''' Reads an entry of this generation from the same table as ado.vb's accessors and keeps it in efr.
    ''' </summary>
    Private Shared Function efs(index As Integer, offset As Integer, length As Integer) As String
        ' The text is stored in efr before it is returned, so the next call of the same accessor
        ' finds the slot set and skips DecodeString. If DecodeString returns Nothing, the slot
        ' stays Nothing and each later call decodes again, because the binary If in the accessors
        ' treats Nothing as a miss. An empty string is not Nothing, so it is kept like any other
        ' text.
        efr(index) = DecodeString(index, offset, length)
        ' The slot is read back, not the call's result, and in one thread the two are the same.
        ' Two threads that find one slot empty at once can both reach here and call DecodeString
        ' with the same arguments; the later write is the one that stays. Text5000 to Text5005 in
        ' the other part of this class read CachedStrings and call DecodeString themselves, so
        ' they neither fill nor read efr.
        Return efr(index)
    End Function

    ''' <summary>
    ''' Every accessor follows this pattern. The binary If returns the efr slot when it is not
    ''' Nothing and evaluates the efs call only when the slot is Nothing. The entry number appears
    ''' three times: in the method name, in the efr index and as the first efs argument. All three
    ''' must stay equal, or the method returns the text of another entry.
    ''' </summary>
    Public Shared Function String1824() As String
        ' The second and third arguments chain from entry to entry: each second argument equals
        ' the previous second argument plus the previous third. Here 135732 + 17 = 135749, which
        ' is the second argument of String1825. Changing one entry's third argument means shifting
        ' the second argument of every entry after it by the same amount, or the chain breaks from
        ' that point on.
        Return If(efr(1824), efs(1824, 135732, 17))
    End Function

    ''' <summary>
    ''' String1825 begins where String1824 ends, 135732 + 17 = 135749, and ends at 135749 + 20 =
    ''' 135769, the second argument of String1826. Widening it by one would move String1826's start
    ''' to 135770.
    ''' </summary>
    Public Shared Function String1825() As String
        ' Suppose this line called efs(1824, ...) while reading efr(1825). efs would then store
        ' into efr(1824), and efr(1825) would stay Nothing, so every call would decode again. Slot
        ' 1824 would also end up holding text decoded from this entry's second and third
        ' arguments.
        Return If(efr(1825), efs(1825, 135749, 20))
    End Function

    Public Shared Function String1826() As String
        ' DecodeString is called inside efs with no handler in this file, so a throw passes out of
        ' this accessor. The assignment in efs never runs in that case, so the slot stays Nothing
        ' and a later call tries again.
        Return If(efr(1826), efs(1826, 135769, 13))
    End Function

    ''' <summary>
    ''' String1826 and String1827 both pass 13, so their starts step by 13: 135769, 135782, then
    ''' 135795 for String1828.
    ''' </summary>
    Public Shared Function String1827() As String
        Return If(efr(1827), efs(1827, 135782, 13))
    End Function

    Public Shared Function String1828() As String
        ' 135795 + 17 = 135812, the second argument of String1829.
        Return If(efr(1828), efs(1828, 135795, 17))
    End Function

    Public Shared Function String1829() As String
        ' efr is Friend Shared, so any code in the assembly can write a slot. A value written into
        ' efr(1829) before this accessor runs is returned as is, and DecodeString is never called
        ' for that entry.
        Return If(efr(1829), efs(1829, 135812, 10))
    End Function

    Public Shared Function String1830() As String
        ' 135822 + 19 = 135841, where String1831 starts.
        Return If(efr(1830), efs(1830, 135822, 19))
    End Function

    Public Shared Function String1831() As String
        Return If(efr(1831), efs(1831, 135841, 14))
    End Function

    ''' <summary>
    ''' String1832's 62 is the first third argument above 20 in this file. 135855 + 62 = 135917
    ''' still lands on String1833's second argument.
    ''' </summary>
    Public Shared Function String1832() As String
        Return If(efr(1832), efs(1832, 135855, 62))
    End Function

    Public Shared Function String1833() As String
        ' String1833 and String1834 together cover 137 + 132 = 269, from 135917 up to 136186, the
        ' second argument of String1835.
        Return If(efr(1833), efs(1833, 135917, 137))
    End Function

    Public Shared Function String1834() As String
        Return If(efr(1834), efs(1834, 136054, 132))
    End Function

    Public Shared Function String1835() As String
        Return If(efr(1835), efs(1835, 136186, 72))
    End Function

    Public Shared Function String1836() As String
        ' 136258 + 104 = 136362, the start of String1837.
        Return If(efr(1836), efs(1836, 136258, 104))
    End Function

    Public Shared Function String1837() As String
        ' 141 is the largest third argument before String1848. 136362 + 141 = 136503 is
        ' String1838's second argument.
        Return If(efr(1837), efs(1837, 136362, 141))
    End Function

    Public Shared Function String1838() As String
        Return If(efr(1838), efs(1838, 136503, 11))
    End Function

    Public Shared Function String1839() As String
        Return If(efr(1839), efs(1839, 136514, 15))
    End Function

    Public Shared Function String1840() As String
        Return If(efr(1840), efs(1840, 136529, 10))
    End Function

    Public Shared Function String1841() As String
        Return If(efr(1841), efs(1841, 136539, 10))
    End Function

    Public Shared Function String1842() As String
        Return If(efr(1842), efs(1842, 136549, 14))
    End Function

    Public Shared Function String1843() As String
        ' With a third argument of 4, String1844 starts only four past this entry: 136563 + 4 =
        ' 136567.
        Return If(efr(1843), efs(1843, 136563, 4))
    End Function

    Public Shared Function String1844() As String
        ' 136567 + 66 = 136633, the start of String1845.
        Return If(efr(1844), efs(1844, 136567, 66))
    End Function

    Public Shared Function String1845() As String
        Return If(efr(1845), efs(1845, 136633, 15))
    End Function

    Public Shared Function String1846() As String
        Return If(efr(1846), efs(1846, 136648, 11))
    End Function

    Public Shared Function String1847() As String
        ' 136659 + 22 = 136681 starts String1848. The ten entries String1838 through String1847
        ' together span 136681 - 136503 = 178.
        Return If(efr(1847), efs(1847, 136659, 22))
    End Function

    Public Shared Function String1848() As String
        ' The chain holds for the largest third argument in this range as well: 136681 + 175 =
        ' 136856, the second argument of String1849.
        Return If(efr(1848), efs(1848, 136681, 175))
    End Function

    Public Shared Function String1849() As String
        ' 136856 + 99 = 136955, the second argument of String1850.
        Return If(efr(1849), efs(1849, 136856, 99))
    End Function

    Public Shared Function String1850() As String
        Return If(efr(1850), efs(1850, 136955, 65))
    End Function

    Public Shared Function String1851() As String
        Return If(efr(1851), efs(1851, 137020, 14))
    End Function

    Public Shared Function String1852() As String
        ' 137034 + 56 = 137090. String1857 uses the same third argument, 56, and 137142 + 56 =
        ' 137198 there.
        Return If(efr(1852), efs(1852, 137034, 56))
    End Function

    Public Shared Function String1853() As String
        Return If(efr(1853), efs(1853, 137090, 10))
    End Function

    Public Shared Function String1854() As String
        Return If(efr(1854), efs(1854, 137100, 13))
    End Function

    Public Shared Function String1855() As String
        Return If(efr(1855), efs(1855, 137113, 15))
    End Function

    Public Shared Function String1856() As String
        Return If(efr(1856), efs(1856, 137128, 14))
    End Function

    Public Shared Function String1857() As String
        Return If(efr(1857), efs(1857, 137142, 56))
    End Function

    Public Shared Function String1858() As String
        ' 137198 + 8 = 137206, the start of String1859.
        Return If(efr(1858), efs(1858, 137198, 8))
    End Function

    Public Shared Function String1859() As String
        Return If(efr(1859), efs(1859, 137206, 55))
    End Function

    Public Shared Function String1860() As String
        Return If(efr(1860), efs(1860, 137261, 58))
    End Function

    Public Shared Function String1861() As String
        ' 137319 + 24 = 137343, the start of String1862.
        Return If(efr(1861), efs(1861, 137319, 24))
    End Function

    Public Shared Function String1862() As String
        Return If(efr(1862), efs(1862, 137343, 10))
    End Function

    ''' <summary>
    ''' The seventeen entries String1863 through String1879 are short. Together they span from
    ''' 137353 to 137598, a total of 245.
    ''' </summary>
    Public Shared Function String1863() As String
        Return If(efr(1863), efs(1863, 137353, 7))
    End Function

    Public Shared Function String1864() As String
        Return If(efr(1864), efs(1864, 137360, 11))
    End Function

    Public Shared Function String1865() As String
        Return If(efr(1865), efs(1865, 137371, 13))
    End Function

    Public Shared Function String1866() As String
        Return If(efr(1866), efs(1866, 137384, 20))
    End Function

    Public Shared Function String1867() As String
        Return If(efr(1867), efs(1867, 137404, 15))
    End Function

    Public Shared Function String1868() As String
        Return If(efr(1868), efs(1868, 137419, 13))
    End Function

    Public Shared Function String1869() As String
        Return If(efr(1869), efs(1869, 137432, 16))
    End Function

    Public Shared Function String1870() As String
        ' 137448 + 29 = 137477. String1878 also passes 29, so 137554 + 29 = 137583.
        Return If(efr(1870), efs(1870, 137448, 29))
    End Function

    Public Shared Function String1871() As String
        Return If(efr(1871), efs(1871, 137477, 8))
    End Function

    Public Shared Function String1872() As String
        Return If(efr(1872), efs(1872, 137485, 14))
    End Function

    Public Shared Function String1873() As String
        Return If(efr(1873), efs(1873, 137499, 16))
    End Function

    Public Shared Function String1874() As String
        Return If(efr(1874), efs(1874, 137515, 9))
    End Function

    Public Shared Function String1875() As String
        Return If(efr(1875), efs(1875, 137524, 14))
    End Function

    Public Shared Function String1876() As String
        ' 137538 + 6 = 137544, the second argument of String1877.
        Return If(efr(1876), efs(1876, 137538, 6))
    End Function

    Public Shared Function String1877() As String
        Return If(efr(1877), efs(1877, 137544, 10))
    End Function

    Public Shared Function String1878() As String
        Return If(efr(1878), efs(1878, 137554, 29))
    End Function

    Public Shared Function String1879() As String
        Return If(efr(1879), efs(1879, 137583, 15))
    End Function

    ''' <summary>
    ''' String1880 through String1891 are twelve longer entries. They run from 137598 to 138396, a
    ''' span of 798, or 66.5 on average.
    ''' </summary>
    Public Shared Function String1880() As String
        Return If(efr(1880), efs(1880, 137598, 67))
    End Function

    Public Shared Function String1881() As String
        Return If(efr(1881), efs(1881, 137665, 71))
    End Function

    Public Shared Function String1882() As String
        Return If(efr(1882), efs(1882, 137736, 70))
    End Function

    Public Shared Function String1883() As String
        ' 137806 + 78 = 137884, the start of String1884.
        Return If(efr(1883), efs(1883, 137806, 78))
    End Function

    Public Shared Function String1884() As String
        Return If(efr(1884), efs(1884, 137884, 70))
    End Function

    Public Shared Function String1885() As String
        Return If(efr(1885), efs(1885, 137954, 58))
    End Function

    Public Shared Function String1886() As String
        Return If(efr(1886), efs(1886, 138012, 64))
    End Function

    Public Shared Function String1887() As String
        Return If(efr(1887), efs(1887, 138076, 62))
    End Function

    Public Shared Function String1888() As String
        Return If(efr(1888), efs(1888, 138138, 52))
    End Function

    Public Shared Function String1889() As String
        Return If(efr(1889), efs(1889, 138190, 71))
    End Function

    Public Shared Function String1890() As String
        Return If(efr(1890), efs(1890, 138261, 65))
    End Function

    Public Shared Function String1891() As String
        Return If(efr(1891), efs(1891, 138326, 70))
    End Function

    Public Shared Function String1892() As String
        ' 138396 + 22 = 138418, the second argument of String1893.
        Return If(efr(1892), efs(1892, 138396, 22))
    End Function

    Public Shared Function String1893() As String
        Return If(efr(1893), efs(1893, 138418, 67))
    End Function

    Public Shared Function String1894() As String
        Return If(efr(1894), efs(1894, 138485, 69))
    End Function

    Public Shared Function String1895() As String
        Return If(efr(1895), efs(1895, 138554, 63))
    End Function

    Public Shared Function String1896() As String
        ' 138617 + 79 = 138696, the start of String1897.
        Return If(efr(1896), efs(1896, 138617, 79))
    End Function

    Public Shared Function String1897() As String
        Return If(efr(1897), efs(1897, 138696, 76))
    End Function

    Public Shared Function String1898() As String
        ' 138772 + 11 = 138783, the second argument of String1899.
        Return If(efr(1898), efs(1898, 138772, 11))
    End Function

    Public Shared Function String1899() As String
        Return If(efr(1899), efs(1899, 138783, 65))
    End Function

    Public Shared Function String1900() As String
        Return If(efr(1900), efs(1900, 138848, 70))
    End Function

    ''' <summary>
    ''' String1901 and String1902 both pass 66, so their starts are 138918 and 138984. String1903
    ''' then starts at 139050.
    ''' </summary>
    Public Shared Function String1901() As String
        Return If(efr(1901), efs(1901, 138918, 66))
    End Function

    Public Shared Function String1902() As String
        Return If(efr(1902), efs(1902, 138984, 66))
    End Function

    Public Shared Function String1903() As String
        ' 139050 + 23 = 139073. The same third argument, 23, returns at String1906, String1909 and
        ' String1912, at starts 139234, 139389 and 139569.
        Return If(efr(1903), efs(1903, 139050, 23))
    End Function

    Public Shared Function String1904() As String
        ' 139073 + 85 = 139158, the second argument of String1905.
        Return If(efr(1904), efs(1904, 139073, 85))
    End Function

    Public Shared Function String1905() As String
        Return If(efr(1905), efs(1905, 139158, 76))
    End Function

    Public Shared Function String1906() As String
        Return If(efr(1906), efs(1906, 139234, 23))
    End Function

    Public Shared Function String1907() As String
        Return If(efr(1907), efs(1907, 139257, 61))
    End Function

    Public Shared Function String1908() As String
        Return If(efr(1908), efs(1908, 139318, 71))
    End Function

    Public Shared Function String1909() As String
        Return If(efr(1909), efs(1909, 139389, 23))
    End Function

    Public Shared Function String1910() As String
        Return If(efr(1910), efs(1910, 139412, 71))
    End Function

    Public Shared Function String1911() As String
        ' 139483 + 86 = 139569, the start of String1912.
        Return If(efr(1911), efs(1911, 139483, 86))
    End Function

    Public Shared Function String1912() As String
        Return If(efr(1912), efs(1912, 139569, 23))
    End Function

    Public Shared Function String1913() As String
        Return If(efr(1913), efs(1913, 139592, 81))
    End Function

    Public Shared Function String1914() As String
        Return If(efr(1914), efs(1914, 139673, 71))
    End Function

    Public Shared Function String1915() As String
        Return If(efr(1915), efs(1915, 139744, 63))
    End Function

    Public Shared Function String1916() As String
        Return If(efr(1916), efs(1916, 139807, 70))
    End Function

    Public Shared Function String1917() As String
        Return If(efr(1917), efs(1917, 139877, 23))
    End Function

    Public Shared Function String1918() As String
        ' 139900 + 60 = 139960, the second argument of String1919.
        Return If(efr(1918), efs(1918, 139900, 60))
    End Function

    Public Shared Function String1919() As String
        Return If(efr(1919), efs(1919, 139960, 72))
    End Function

    Public Shared Function String1920() As String
        Return If(efr(1920), efs(1920, 140032, 76))
    End Function

    Public Shared Function String1921() As String
        Return If(efr(1921), efs(1921, 140108, 72))
    End Function

    Public Shared Function String1922() As String
        Return If(efr(1922), efs(1922, 140180, 67))
    End Function

    Public Shared Function String1923() As String
        Return If(efr(1923), efs(1923, 140247, 58))
    End Function

    ''' <summary>
    ''' String1924 and String1925 both pass 70. That gives starts 140305 and 140375, then 140445 for
    ''' String1926.
    ''' </summary>
    Public Shared Function String1924() As String
        Return If(efr(1924), efs(1924, 140305, 70))
    End Function

    Public Shared Function String1925() As String
        Return If(efr(1925), efs(1925, 140375, 70))
    End Function

    Public Shared Function String1926() As String
        Return If(efr(1926), efs(1926, 140445, 64))
    End Function

    Public Shared Function String1927() As String
        Return If(efr(1927), efs(1927, 140509, 59))
    End Function

    Public Shared Function String1928() As String
        ' 140568 + 23 = 140591, the second argument of String1929.
        Return If(efr(1928), efs(1928, 140568, 23))
    End Function

    Public Shared Function String1929() As String
        Return If(efr(1929), efs(1929, 140591, 46))
    End Function

    Public Shared Function String1930() As String
        Return If(efr(1930), efs(1930, 140637, 56))
    End Function

    Public Shared Function String1931() As String
        Return If(efr(1931), efs(1931, 140693, 50))
    End Function

    Public Shared Function String1932() As String
        ' 140743 + 51 = 140794, the start of String1933.
        Return If(efr(1932), efs(1932, 140743, 51))
    End Function

    Public Shared Function String1933() As String
        Return If(efr(1933), efs(1933, 140794, 61))
    End Function

    Public Shared Function String1934() As String
        Return If(efr(1934), efs(1934, 140855, 23))
    End Function

    Public Shared Function String1935() As String
        Return If(efr(1935), efs(1935, 140878, 58))
    End Function

    Public Shared Function String1936() As String
        ' 140936 + 80 = 141016, the second argument of String1937.
        Return If(efr(1936), efs(1936, 140936, 80))
    End Function

    Public Shared Function String1937() As String
        Return If(efr(1937), efs(1937, 141016, 61))
    End Function

    Public Shared Function String1938() As String
        Return If(efr(1938), efs(1938, 141077, 76))
    End Function

    Public Shared Function String1939() As String
        Return If(efr(1939), efs(1939, 141153, 23))
    End Function

    Public Shared Function String1940() As String
        ' String1940 passes 82 and String1941 passes 81. Together they take 141176 up to 141258 +
        ' 81 = 141339.
        Return If(efr(1940), efs(1940, 141176, 82))
    End Function

    Public Shared Function String1941() As String
        Return If(efr(1941), efs(1941, 141258, 81))
    End Function

    Public Shared Function String1942() As String
        Return If(efr(1942), efs(1942, 141339, 74))
    End Function

    Public Shared Function String1943() As String
        Return If(efr(1943), efs(1943, 141413, 23))
    End Function

    Public Shared Function String1944() As String
        Return If(efr(1944), efs(1944, 141436, 59))
    End Function

    Public Shared Function String1945() As String
        Return If(efr(1945), efs(1945, 141495, 62))
    End Function

    Public Shared Function String1946() As String
        Return If(efr(1946), efs(1946, 141557, 63))
    End Function

    Public Shared Function String1947() As String
        ' 141620 + 22 = 141642. Between here and String1997 the short entries pass 22 rather than
        ' 23, and the chain is unaffected.
        Return If(efr(1947), efs(1947, 141620, 22))
    End Function

    Public Shared Function String1948() As String
        Return If(efr(1948), efs(1948, 141642, 43))
    End Function

    Public Shared Function String1949() As String
        Return If(efr(1949), efs(1949, 141685, 63))
    End Function

    Public Shared Function String1950() As String
        Return If(efr(1950), efs(1950, 141748, 73))
    End Function

    Public Shared Function String1951() As String
        ' 141821 + 97 = 141918, the second argument of String1952.
        Return If(efr(1951), efs(1951, 141821, 97))
    End Function

    Public Shared Function String1952() As String
        Return If(efr(1952), efs(1952, 141918, 87))
    End Function

    Public Shared Function String1953() As String
        Return If(efr(1953), efs(1953, 142005, 71))
    End Function

    Public Shared Function String1954() As String
        Return If(efr(1954), efs(1954, 142076, 64))
    End Function

    Public Shared Function String1955() As String
        Return If(efr(1955), efs(1955, 142140, 22))
    End Function

    Public Shared Function String1956() As String
        Return If(efr(1956), efs(1956, 142162, 65))
    End Function

    Public Shared Function String1957() As String
        Return If(efr(1957), efs(1957, 142227, 50))
    End Function

    Public Shared Function String1958() As String
        Return If(efr(1958), efs(1958, 142277, 61))
    End Function

    Public Shared Function String1959() As String
        Return If(efr(1959), efs(1959, 142338, 70))
    End Function

    Public Shared Function String1960() As String
        Return If(efr(1960), efs(1960, 142408, 72))
    End Function

    Public Shared Function String1961() As String
        Return If(efr(1961), efs(1961, 142480, 50))
    End Function

    Public Shared Function String1962() As String
        Return If(efr(1962), efs(1962, 142530, 69))
    End Function

    Public Shared Function String1963() As String
        Return If(efr(1963), efs(1963, 142599, 22))
    End Function

    Public Shared Function String1964() As String
        Return If(efr(1964), efs(1964, 142621, 80))
    End Function

    Public Shared Function String1965() As String
        Return If(efr(1965), efs(1965, 142701, 83))
    End Function

    Public Shared Function String1966() As String
        ' 142784 + 96 = 142880, the start of String1967.
        Return If(efr(1966), efs(1966, 142784, 96))
    End Function

    Public Shared Function String1967() As String
        Return If(efr(1967), efs(1967, 142880, 22))
    End Function

    Public Shared Function String1968() As String
        ' 100 is the first third argument of three digits since String1848. 142902 + 100 = 143002
        ' starts String1969.
        Return If(efr(1968), efs(1968, 142902, 100))
    End Function

    Public Shared Function String1969() As String
        Return If(efr(1969), efs(1969, 143002, 57))
    End Function

    Public Shared Function String1970() As String
        Return If(efr(1970), efs(1970, 143059, 67))
    End Function

    Public Shared Function String1971() As String
        Return If(efr(1971), efs(1971, 143126, 61))
    End Function

    Public Shared Function String1972() As String
        Return If(efr(1972), efs(1972, 143187, 65))
    End Function

    Public Shared Function String1973() As String
        Return If(efr(1973), efs(1973, 143252, 70))
    End Function

    Public Shared Function String1974() As String
        Return If(efr(1974), efs(1974, 143322, 74))
    End Function

    Public Shared Function String1975() As String
        Return If(efr(1975), efs(1975, 143396, 22))
    End Function

    Public Shared Function String1976() As String
        Return If(efr(1976), efs(1976, 143418, 50))
    End Function

    Public Shared Function String1977() As String
        Return If(efr(1977), efs(1977, 143468, 77))
    End Function

    Public Shared Function String1978() As String
        Return If(efr(1978), efs(1978, 143545, 83))
    End Function

    Public Shared Function String1979() As String
        Return If(efr(1979), efs(1979, 143628, 64))
    End Function

    Public Shared Function String1980() As String
        Return If(efr(1980), efs(1980, 143692, 65))
    End Function

    Public Shared Function String1981() As String
        ' 143757 + 91 = 143848, the second argument of String1982.
        Return If(efr(1981), efs(1981, 143757, 91))
    End Function

    Public Shared Function String1982() As String
        Return If(efr(1982), efs(1982, 143848, 71))
    End Function

    Public Shared Function String1983() As String
        Return If(efr(1983), efs(1983, 143919, 22))
    End Function

    Public Shared Function String1984() As String
        Return If(efr(1984), efs(1984, 143941, 90))
    End Function

    Public Shared Function String1985() As String
        Return If(efr(1985), efs(1985, 144031, 62))
    End Function

    Public Shared Function String1986() As String
        Return If(efr(1986), efs(1986, 144093, 22))
    End Function

    Public Shared Function String1987() As String
        Return If(efr(1987), efs(1987, 144115, 87))
    End Function

    Public Shared Function String1988() As String
        Return If(efr(1988), efs(1988, 144202, 71))
    End Function

    Public Shared Function String1989() As String
        Return If(efr(1989), efs(1989, 144273, 22))
    End Function

    Public Shared Function String1990() As String
        ' 144295 + 101 = 144396, the start of String1991.
        Return If(efr(1990), efs(1990, 144295, 101))
    End Function

    Public Shared Function String1991() As String
        Return If(efr(1991), efs(1991, 144396, 79))
    End Function

    Public Shared Function String1992() As String
        Return If(efr(1992), efs(1992, 144475, 22))
    End Function

    Public Shared Function String1993() As String
        Return If(efr(1993), efs(1993, 144497, 58))
    End Function

    Public Shared Function String1994() As String
        Return If(efr(1994), efs(1994, 144555, 60))
    End Function

    Public Shared Function String1995() As String
        Return If(efr(1995), efs(1995, 144615, 63))
    End Function

    Public Shared Function String1996() As String
        Return If(efr(1996), efs(1996, 144678, 46))
    End Function

    Public Shared Function String1997() As String
        Return If(efr(1997), efs(1997, 144724, 22))
    End Function

    Public Shared Function String1998() As String
        Return If(efr(1998), efs(1998, 144746, 63))
    End Function

    Public Shared Function String1999() As String
        ' 144809 + 68 = 144877 starts String2000. The 176 entries String1824 through String1999
        ' span 144877 - 135732 = 9145.
        Return If(efr(1999), efs(1999, 144809, 68))
    End Function

    Public Shared Function String2000() As String
        ' Worked check in the middle of the range: 144877 + 58 = 144935, the second argument of
        ' String2001. When editing, recompute from the nearest entry above rather than trusting a
        ' single value.
        Return If(efr(2000), efs(2000, 144877, 58))
    End Function

    Public Shared Function String2001() As String
        Return If(efr(2001), efs(2001, 144935, 59))
    End Function

    Public Shared Function String2002() As String
        Return If(efr(2002), efs(2002, 144994, 67))
    End Function

    Public Shared Function String2003() As String
        ' 145061 + 23 = 145084, the second argument of String2004.
        Return If(efr(2003), efs(2003, 145061, 23))
    End Function

    Public Shared Function String2004() As String
        Return If(efr(2004), efs(2004, 145084, 61))
    End Function

    Public Shared Function String2005() As String
        Return If(efr(2005), efs(2005, 145145, 80))
    End Function

    Public Shared Function String2006() As String
        ' 145225 + 21 = 145246. From here on, 21 appears among the short entries alongside 22 and
        ' 23.
        Return If(efr(2006), efs(2006, 145225, 21))
    End Function

    Public Shared Function String2007() As String
        Return If(efr(2007), efs(2007, 145246, 68))
    End Function

    Public Shared Function String2008() As String
        Return If(efr(2008), efs(2008, 145314, 75))
    End Function

    Public Shared Function String2009() As String
        Return If(efr(2009), efs(2009, 145389, 79))
    End Function

    Public Shared Function String2010() As String
        Return If(efr(2010), efs(2010, 145468, 68))
    End Function

    Public Shared Function String2011() As String
        Return If(efr(2011), efs(2011, 145536, 53))
    End Function

    Public Shared Function String2012() As String
        ' 145589 + 41 = 145630, the start of String2013.
        Return If(efr(2012), efs(2012, 145589, 41))
    End Function

    Public Shared Function String2013() As String
        Return If(efr(2013), efs(2013, 145630, 21))
    End Function

    Public Shared Function String2014() As String
        Return If(efr(2014), efs(2014, 145651, 56))
    End Function

    Public Shared Function String2015() As String
        Return If(efr(2015), efs(2015, 145707, 73))
    End Function

    Public Shared Function String2016() As String
        Return If(efr(2016), efs(2016, 145780, 55))
    End Function

    Public Shared Function String2017() As String
        Return If(efr(2017), efs(2017, 145835, 61))
    End Function

    Public Shared Function String2018() As String
        Return If(efr(2018), efs(2018, 145896, 63))
    End Function

    Public Shared Function String2019() As String
        Return If(efr(2019), efs(2019, 145959, 62))
    End Function

    Public Shared Function String2020() As String
        Return If(efr(2020), efs(2020, 146021, 21))
    End Function

    Public Shared Function String2021() As String
        Return If(efr(2021), efs(2021, 146042, 76))
    End Function

    Public Shared Function String2022() As String
        Return If(efr(2022), efs(2022, 146118, 21))
    End Function

    Public Shared Function String2023() As String
        Return If(efr(2023), efs(2023, 146139, 73))
    End Function

    Public Shared Function String2024() As String
        Return If(efr(2024), efs(2024, 146212, 51))
    End Function

    Public Shared Function String2025() As String
        Return If(efr(2025), efs(2025, 146263, 76))
    End Function

    Public Shared Function String2026() As String
        Return If(efr(2026), efs(2026, 146339, 74))
    End Function

    Public Shared Function String2027() As String
        Return If(efr(2027), efs(2027, 146413, 21))
    End Function

    Public Shared Function String2028() As String
        ' 146434 + 90 = 146524, the second argument of String2029.
        Return If(efr(2028), efs(2028, 146434, 90))
    End Function

    Public Shared Function String2029() As String
        Return If(efr(2029), efs(2029, 146524, 21))
    End Function

    Public Shared Function String2030() As String
        Return If(efr(2030), efs(2030, 146545, 78))
    End Function

    Public Shared Function String2031() As String
        Return If(efr(2031), efs(2031, 146623, 80))
    End Function

    Public Shared Function String2032() As String
        ' 146703 + 85 = 146788, the start of String2033.
        Return If(efr(2032), efs(2032, 146703, 85))
    End Function

    Public Shared Function String2033() As String
        Return If(efr(2033), efs(2033, 146788, 66))
    End Function

    Public Shared Function String2034() As String
        Return If(efr(2034), efs(2034, 146854, 81))
    End Function

    Public Shared Function String2035() As String
        Return If(efr(2035), efs(2035, 146935, 75))
    End Function

    Public Shared Function String2036() As String
        Return If(efr(2036), efs(2036, 147010, 58))
    End Function

    Public Shared Function String2037() As String
        Return If(efr(2037), efs(2037, 147068, 21))
    End Function

    Public Shared Function String2038() As String
        Return If(efr(2038), efs(2038, 147089, 61))
    End Function

    Public Shared Function String2039() As String
        Return If(efr(2039), efs(2039, 147150, 21))
    End Function

    Public Shared Function String2040() As String
        Return If(efr(2040), efs(2040, 147171, 55))
    End Function

    Public Shared Function String2041() As String
        Return If(efr(2041), efs(2041, 147226, 66))
    End Function

    Public Shared Function String2042() As String
        Return If(efr(2042), efs(2042, 147292, 72))
    End Function

    Public Shared Function String2043() As String
        Return If(efr(2043), efs(2043, 147364, 21))
    End Function

    Public Shared Function String2044() As String
        Return If(efr(2044), efs(2044, 147385, 52))
    End Function

    Public Shared Function String2045() As String
        ' 147437 + 49 = 147486. String2047 also passes 49, and 147564 + 49 = 147613 there.
        Return If(efr(2045), efs(2045, 147437, 49))
    End Function

    Public Shared Function String2046() As String
        Return If(efr(2046), efs(2046, 147486, 78))
    End Function

    Public Shared Function String2047() As String
        Return If(efr(2047), efs(2047, 147564, 49))
    End Function

    Public Shared Function String2048() As String
        Return If(efr(2048), efs(2048, 147613, 54))
    End Function

    Public Shared Function String2049() As String
        Return If(efr(2049), efs(2049, 147667, 45))
    End Function

    Public Shared Function String2050() As String
        Return If(efr(2050), efs(2050, 147712, 62))
    End Function

    Public Shared Function String2051() As String
        Return If(efr(2051), efs(2051, 147774, 69))
    End Function

    Public Shared Function String2052() As String
        Return If(efr(2052), efs(2052, 147843, 75))
    End Function

    Public Shared Function String2053() As String
        Return If(efr(2053), efs(2053, 147918, 21))
    End Function

    Public Shared Function String2054() As String
        Return If(efr(2054), efs(2054, 147939, 64))
    End Function

    Public Shared Function String2055() As String
        Return If(efr(2055), efs(2055, 148003, 21))
    End Function

    Public Shared Function String2056() As String
        Return If(efr(2056), efs(2056, 148024, 82))
    End Function

    Public Shared Function String2057() As String
        Return If(efr(2057), efs(2057, 148106, 50))
    End Function

    Public Shared Function String2058() As String
        ' 148156 + 22 = 148178, the second argument of String2059.
        Return If(efr(2058), efs(2058, 148156, 22))
    End Function

    Public Shared Function String2059() As String
        Return If(efr(2059), efs(2059, 148178, 64))
    End Function

    Public Shared Function String2060() As String
        Return If(efr(2060), efs(2060, 148242, 72))
    End Function

    Public Shared Function String2061() As String
        Return If(efr(2061), efs(2061, 148314, 69))
    End Function

    Public Shared Function String2062() As String
        Return If(efr(2062), efs(2062, 148383, 59))
    End Function

    Public Shared Function String2063() As String
        Return If(efr(2063), efs(2063, 148442, 45))
    End Function

    Public Shared Function String2064() As String
        Return If(efr(2064), efs(2064, 148487, 22))
    End Function

    Public Shared Function String2065() As String
        Return If(efr(2065), efs(2065, 148509, 67))
    End Function

    Public Shared Function String2066() As String
        Return If(efr(2066), efs(2066, 148576, 70))
    End Function

    Public Shared Function String2067() As String
        Return If(efr(2067), efs(2067, 148646, 64))
    End Function

    Public Shared Function String2068() As String
        Return If(efr(2068), efs(2068, 148710, 56))
    End Function

    Public Shared Function String2069() As String
        Return If(efr(2069), efs(2069, 148766, 22))
    End Function

    Public Shared Function String2070() As String
        Return If(efr(2070), efs(2070, 148788, 63))
    End Function

    Public Shared Function String2071() As String
        Return If(efr(2071), efs(2071, 148851, 73))
    End Function

    Public Shared Function String2072() As String
        Return If(efr(2072), efs(2072, 148924, 21))
    End Function

    Public Shared Function String2073() As String
        Return If(efr(2073), efs(2073, 148945, 61))
    End Function

    Public Shared Function String2074() As String
        Return If(efr(2074), efs(2074, 149006, 79))
    End Function

    Public Shared Function String2075() As String
        ' 149085 + 93 = 149178, the start of String2076.
        Return If(efr(2075), efs(2075, 149085, 93))
    End Function

    Public Shared Function String2076() As String
        ' 149178 + 47 = 149225. The 77 entries String2000 through String2076 span 149225 - 144877
        ' = 4348.
        Return If(efr(2076), efs(2076, 149178, 47))
    End Function

    Public Shared Function String2077() As String
        ' 149225 + 6 = 149231. From String2077 to String2093 the third arguments stay between 5
        ' and 19.
        Return If(efr(2077), efs(2077, 149225, 6))
    End Function

    Public Shared Function String2078() As String
        Return If(efr(2078), efs(2078, 149231, 7))
    End Function

    Public Shared Function String2079() As String
        Return If(efr(2079), efs(2079, 149238, 12))
    End Function

    Public Shared Function String2080() As String
        Return If(efr(2080), efs(2080, 149250, 15))
    End Function

    Public Shared Function String2081() As String
        Return If(efr(2081), efs(2081, 149265, 9))
    End Function

    Public Shared Function String2082() As String
        Return If(efr(2082), efs(2082, 149274, 13))
    End Function

    Public Shared Function String2083() As String
        Return If(efr(2083), efs(2083, 149287, 19))
    End Function

    Public Shared Function String2084() As String
        ' 149306 + 5 = 149311, the second argument of String2085.
        Return If(efr(2084), efs(2084, 149306, 5))
    End Function

    Public Shared Function String2085() As String
        Return If(efr(2085), efs(2085, 149311, 17))
    End Function

    Public Shared Function String2086() As String
        Return If(efr(2086), efs(2086, 149328, 14))
    End Function

    Public Shared Function String2087() As String
        Return If(efr(2087), efs(2087, 149342, 16))
    End Function

    Public Shared Function String2088() As String
        Return If(efr(2088), efs(2088, 149358, 17))
    End Function

    Public Shared Function String2089() As String
        Return If(efr(2089), efs(2089, 149375, 18))
    End Function

    Public Shared Function String2090() As String
        ' String2090 and String2091 both pass 11: 149393, 149404, then 149415 for String2092.
        Return If(efr(2090), efs(2090, 149393, 11))
    End Function

    Public Shared Function String2091() As String
        Return If(efr(2091), efs(2091, 149404, 11))
    End Function

    Public Shared Function String2092() As String
        Return If(efr(2092), efs(2092, 149415, 12))
    End Function

    Public Shared Function String2093() As String
        ' 149427 + 13 = 149440, the start of String2094.
        Return If(efr(2093), efs(2093, 149427, 13))
    End Function

    Public Shared Function String2094() As String
        ' A third argument of 122 sits between much smaller ones here, and the chain still holds:
        ' 149440 + 122 = 149562, the second argument of String2095.
        Return If(efr(2094), efs(2094, 149440, 122))
    End Function

    Public Shared Function String2095() As String
        ' 149562 + 9 = 149571, the second argument of String2096.
        Return If(efr(2095), efs(2095, 149562, 9))
    End Function

    Public Shared Function String2096() As String
        ' 149571 + 5 = 149576, the start of String2097.
        Return If(efr(2096), efs(2096, 149571, 5))
    End Function

    Public Shared Function String2097() As String
        Return If(efr(2097), efs(2097, 149576, 8))
    End Function

    Public Shared Function String2098() As String
        Return If(efr(2098), efs(2098, 149584, 16))
    End Function

    Public Shared Function String2099() As String
        Return If(efr(2099), efs(2099, 149600, 19))
    End Function

    Public Shared Function String2100() As String
        Return If(efr(2100), efs(2100, 149619, 12))
    End Function

    Public Shared Function String2101() As String
        Return If(efr(2101), efs(2101, 149631, 14))
    End Function

    Public Shared Function String2102() As String
        Return If(efr(2102), efs(2102, 149645, 11))
    End Function

    Public Shared Function String2103() As String
        ' 149656 + 15 = 149671, the second argument of String2104.
        Return If(efr(2103), efs(2103, 149656, 15))
    End Function

    Public Shared Function String2104() As String
        Return If(efr(2104), efs(2104, 149671, 8))
    End Function

    Public Shared Function String2105() As String
        ' 149679 + 13 = 149692, the start of String2106.
        Return If(efr(2105), efs(2105, 149679, 13))
    End Function

    Public Shared Function String2106() As String
        ' Small third arguments chain the same way: 149692 + 3 = 149695, the second argument of
        ' String2107.
        Return If(efr(2106), efs(2106, 149692, 3))
    End Function

    Public Shared Function String2107() As String
        ' 149695 + 16 = 149711, the second argument of String2108.
        Return If(efr(2107), efs(2107, 149695, 16))
    End Function

    Public Shared Function String2108() As String
        Return If(efr(2108), efs(2108, 149711, 18))
    End Function

    Public Shared Function String2109() As String
        ' The eleven entries String2109 through String2119 pass between 53 and 63. Together they
        ' run from 149729 to 150379, a span of 650.
        Return If(efr(2109), efs(2109, 149729, 61))
    End Function

    Public Shared Function String2110() As String
        Return If(efr(2110), efs(2110, 149790, 63))
    End Function

    Public Shared Function String2111() As String
        Return If(efr(2111), efs(2111, 149853, 57))
    End Function

    Public Shared Function String2112() As String
        Return If(efr(2112), efs(2112, 149910, 63))
    End Function

    Public Shared Function String2113() As String
        Return If(efr(2113), efs(2113, 149973, 53))
    End Function

    Public Shared Function String2114() As String
        Return If(efr(2114), efs(2114, 150026, 57))
    End Function

    Public Shared Function String2115() As String
        Return If(efr(2115), efs(2115, 150083, 61))
    End Function

    Public Shared Function String2116() As String
        Return If(efr(2116), efs(2116, 150144, 58))
    End Function

    Public Shared Function String2117() As String
        ' String2117 and String2118 both pass 60: 150202, 150262, then 150322 for String2119.
        Return If(efr(2117), efs(2117, 150202, 60))
    End Function

    Public Shared Function String2118() As String
        Return If(efr(2118), efs(2118, 150262, 60))
    End Function

    Public Shared Function String2119() As String
        Return If(efr(2119), efs(2119, 150322, 57))
    End Function

    Public Shared Function String2120() As String
        ' 150379 + 36 = 150415, the start of String2121.
        Return If(efr(2120), efs(2120, 150379, 36))
    End Function

    Public Shared Function String2121() As String
        Return If(efr(2121), efs(2121, 150415, 6))
    End Function

    Public Shared Function String2122() As String
        Return If(efr(2122), efs(2122, 150421, 51))
    End Function

    Public Shared Function String2123() As String
        Return If(efr(2123), efs(2123, 150472, 10))
    End Function

    Public Shared Function String2124() As String
        ' String2124 and String2125 both pass 9: 150482, 150491, then 150500, where String2126
        ' starts.
        Return If(efr(2124), efs(2124, 150482, 9))
    End Function

    Public Shared Function String2125() As String
        Return If(efr(2125), efs(2125, 150491, 9))
    End Function

    Public Shared Function String2126() As String
        ' Three entries in a row have a third argument of 3, so their second arguments step by
        ' exactly 3: 150500, 150503, 150506.
        Return If(efr(2126), efs(2126, 150500, 3))
    End Function

    Public Shared Function String2127() As String
        Return If(efr(2127), efs(2127, 150503, 3))
    End Function

    Public Shared Function String2128() As String
        Return If(efr(2128), efs(2128, 150506, 3))
    End Function

    Public Shared Function String2129() As String
        ' 150509 + 6 = 150515, the second argument of String2130.
        Return If(efr(2129), efs(2129, 150509, 6))
    End Function

    Public Shared Function String2130() As String
        ' 150515 + 25 = 150540, the start of String2131.
        Return If(efr(2130), efs(2130, 150515, 25))
    End Function

    Public Shared Function String2131() As String
        Return If(efr(2131), efs(2131, 150540, 7))
    End Function

    Public Shared Function String2132() As String
        Return If(efr(2132), efs(2132, 150547, 14))
    End Function

    Public Shared Function String2133() As String
        Return If(efr(2133), efs(2133, 150561, 6))
    End Function

    Public Shared Function String2134() As String
        Return If(efr(2134), efs(2134, 150567, 16))
    End Function

    Public Shared Function String2135() As String
        Return If(efr(2135), efs(2135, 150583, 14))
    End Function

    Public Shared Function String2136() As String
        Return If(efr(2136), efs(2136, 150597, 13))
    End Function

    Public Shared Function String2137() As String
        Return If(efr(2137), efs(2137, 150610, 14))
    End Function

    Public Shared Function String2138() As String
        Return If(efr(2138), efs(2138, 150624, 16))
    End Function

    Public Shared Function String2139() As String
        Return If(efr(2139), efs(2139, 150640, 6))
    End Function

    Public Shared Function String2140() As String
        Return If(efr(2140), efs(2140, 150646, 10))
    End Function

    Public Shared Function String2141() As String
        Return If(efr(2141), efs(2141, 150656, 13))
    End Function

    Public Shared Function String2142() As String
        Return If(efr(2142), efs(2142, 150669, 21))
    End Function

    Public Shared Function String2143() As String
        Return If(efr(2143), efs(2143, 150690, 22))
    End Function

    Public Shared Function String2144() As String
        ' String2144 through String2147 each pass 18, giving starts 150712, 150730, 150748 and
        ' 150766. Then 150766 + 18 = 150784 starts String2148.
        Return If(efr(2144), efs(2144, 150712, 18))
    End Function

    Public Shared Function String2145() As String
        Return If(efr(2145), efs(2145, 150730, 18))
    End Function

    Public Shared Function String2146() As String
        Return If(efr(2146), efs(2146, 150748, 18))
    End Function

    Public Shared Function String2147() As String
        Return If(efr(2147), efs(2147, 150766, 18))
    End Function

    Public Shared Function String2148() As String
        ' 150784 + 22 = 150806, the second argument of String2149.
        Return If(efr(2148), efs(2148, 150784, 22))
    End Function

    Public Shared Function String2149() As String
        Return If(efr(2149), efs(2149, 150806, 18))
    End Function

    Public Shared Function String2150() As String
        Return If(efr(2150), efs(2150, 150824, 17))
    End Function

    Public Shared Function String2151() As String
        Return If(efr(2151), efs(2151, 150841, 14))
    End Function

    Public Shared Function String2152() As String
        Return If(efr(2152), efs(2152, 150855, 17))
    End Function

    Public Shared Function String2153() As String
        Return If(efr(2153), efs(2153, 150872, 20))
    End Function

    Public Shared Function String2154() As String
        Return If(efr(2154), efs(2154, 150892, 13))
    End Function

    Public Shared Function String2155() As String
        Return If(efr(2155), efs(2155, 150905, 7))
    End Function

    Public Shared Function String2156() As String
        Return If(efr(2156), efs(2156, 150912, 13))
    End Function

    Public Shared Function String2157() As String
        Return If(efr(2157), efs(2157, 150925, 18))
    End Function

    Public Shared Function String2158() As String
        Return If(efr(2158), efs(2158, 150943, 15))
    End Function

    Public Shared Function String2159() As String
        Return If(efr(2159), efs(2159, 150958, 12))
    End Function

    Public Shared Function String2160() As String
        Return If(efr(2160), efs(2160, 150970, 20))
    End Function

    Public Shared Function String2161() As String
        ' 150990 + 110 = 151100. This is the largest third argument since String2094's 122.
        Return If(efr(2161), efs(2161, 150990, 110))
    End Function

    Public Shared Function String2162() As String
        Return If(efr(2162), efs(2162, 151100, 27))
    End Function

    Public Shared Function String2163() As String
        Return If(efr(2163), efs(2163, 151127, 14))
    End Function

    Public Shared Function String2164() As String
        Return If(efr(2164), efs(2164, 151141, 17))
    End Function

    Public Shared Function String2165() As String
        Return If(efr(2165), efs(2165, 151158, 20))
    End Function

    Public Shared Function String2166() As String
        Return If(efr(2166), efs(2166, 151178, 7))
    End Function

    Public Shared Function String2167() As String
        ' String2167 through String2169 each pass 8: 151185, 151193, 151201, then 151209 for
        ' String2170.
        Return If(efr(2167), efs(2167, 151185, 8))
    End Function

    Public Shared Function String2168() As String
        Return If(efr(2168), efs(2168, 151193, 8))
    End Function

    Public Shared Function String2169() As String
        Return If(efr(2169), efs(2169, 151201, 8))
    End Function

    Public Shared Function String2170() As String
        Return If(efr(2170), efs(2170, 151209, 6))
    End Function

    Public Shared Function String2171() As String
        Return If(efr(2171), efs(2171, 151215, 13))
    End Function

    Public Shared Function String2172() As String
        ' String2172 and String2173 both pass 17: 151228, 151245, then 151262 for String2174.
        Return If(efr(2172), efs(2172, 151228, 17))
    End Function

    Public Shared Function String2173() As String
        Return If(efr(2173), efs(2173, 151245, 17))
    End Function

    Public Shared Function String2174() As String
        Return If(efr(2174), efs(2174, 151262, 10))
    End Function

    Public Shared Function String2175() As String
        Return If(efr(2175), efs(2175, 151272, 11))
    End Function

    Public Shared Function String2176() As String
        Return If(efr(2176), efs(2176, 151283, 13))
    End Function

    Public Shared Function String2177() As String
        ' 151296 + 16 = 151312, the second argument of String2178.
        Return If(efr(2177), efs(2177, 151296, 16))
    End Function

    ''' <summary>
    ''' The 355 accessors String1824 through String2178 run from 135732 to 151357, a total of 15625.
    ''' Each second argument equals the previous second argument plus the previous third, with no
    ''' gap or overlap anywhere in that span.
    ''' </summary>
    Public Shared Function String2178() As String
        ' Highest entry read in this range. An entry 2179 placed after it would take 151312 + 45 =
        ' 151357 as its second argument, and efr would then need an upper bound of at least 2179.
        Return If(efr(2178), efs(2178, 151312, 45))
    End Function
End Class
End Namespace
