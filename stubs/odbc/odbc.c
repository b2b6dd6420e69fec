/* Stand-in for one part of Windows' ODBC driver manager. Given a connection string that names no
 * data source and no driver, Windows connects through the data source named Default; unixODBC
 * does so only when it may prompt, and System.Data.Odbc never lets it. Loaded as libodbc.so.2 in
 * place of unixODBC's library (its folder first on LD_LIBRARY_PATH), this defines SQLDriverConnectW
 * alone: it puts "DSN=Default;" before such a string and hands the call on to unixODBC, which is a
 * NEEDED entry of this library and so serves every other call. stubs/setup.sh builds it. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdlib.h>
#include <string.h>

typedef unsigned short SQLWCHAR;
typedef short SQLSMALLINT;
typedef short SQLRETURN;
#define SQL_NTS (-3)
#define SQL_ERROR (-1)

typedef SQLRETURN (*driver_connect)(void *, void *, SQLWCHAR *, SQLSMALLINT, SQLWCHAR *, SQLSMALLINT,
                                    SQLSMALLINT *, unsigned short);

/* Whether the key stands at s[i], at the start of the string or after a ';', followed by '='. */
static int key_at(const SQLWCHAR *s, int i, int len, const char *key)
{
    int n = strlen(key);
    if (i > 0 && s[i - 1] != ';')
        return 0;
    for (int k = 0; k < n; k++)
        if (i + k >= len || (s[i + k] | 0x20) != (key[k] | 0x20))
            return 0;
    return i + n < len && s[i + n] == '=';
}

SQLRETURN SQLDriverConnectW(void *hdbc, void *hwnd, SQLWCHAR *in, SQLSMALLINT in_len, SQLWCHAR *out,
                            SQLSMALLINT out_max, SQLSMALLINT *out_len, unsigned short completion)
{
    driver_connect next = (driver_connect)dlsym(RTLD_NEXT, "SQLDriverConnectW");
    int len = in_len;
    if (len == SQL_NTS)
        for (len = 0; in[len]; len++)
            ;
    for (int i = 0; i < len; i++)
        if (key_at(in, i, len, "DSN") || key_at(in, i, len, "DRIVER") || key_at(in, i, len, "FILEDSN"))
            return next(hdbc, hwnd, in, in_len, out, out_max, out_len, completion);

    static const char prefix[] = "DSN=Default;";
    int p = sizeof prefix - 1;
    SQLWCHAR *with_dsn = malloc((p + len + 1) * sizeof(SQLWCHAR));
    if (!with_dsn)
        return SQL_ERROR;
    for (int k = 0; k < p; k++)
        with_dsn[k] = prefix[k];
    memcpy(with_dsn + p, in, len * sizeof(SQLWCHAR));
    with_dsn[p + len] = 0;
    SQLRETURN rc = next(hdbc, hwnd, with_dsn, p + len, out, out_max, out_len, completion);
    free(with_dsn);
    return rc;
}
