/* Stand-in for a driver's setup library, which unixODBC's SQLConfigDataSource calls (ConfigDSN)
 * and which Debian ships none of for FreeTDS: it adds a data source with the attributes it is
 * given and removes it on ODBC_REMOVE_DSN, through unixODBC's installer calls. tests/run builds
 * it as libodbcsetup-standin.so; stubs/odbc/odbcinst.ini names it as Setup. */
#include <string.h>
#include <strings.h>
#include <sqlext.h>
#include <odbcinst.h>

BOOL ConfigDSN(HWND parent, WORD request, LPCSTR driver, LPCSTR attributes)
{
	char dsn[SQL_MAX_DSN_LENGTH + 1] = "";
	const char *a;

	(void) parent;
	for (a = attributes; a && *a; a += strlen(a) + 1)
		if (strncasecmp(a, "DSN=", 4) == 0)
			strncpy(dsn, a + 4, sizeof(dsn) - 1);
	if (!*dsn)
		return 0;
	if (request == ODBC_REMOVE_DSN)
		return SQLRemoveDSNFromIni(dsn);
	if (request != ODBC_ADD_DSN && request != ODBC_CONFIG_DSN)
		return 0;
	if (!SQLWriteDSNToIni(dsn, driver))
		return 0;
	for (a = attributes; *a; a += strlen(a) + 1) {
		const char *eq = strchr(a, '=');
		char key[256];
		size_t n = eq ? (size_t) (eq - a) : 0;

		if (!eq || n >= sizeof(key) || strncasecmp(a, "DSN=", 4) == 0)
			continue;
		memcpy(key, a, n);
		key[n] = '\0';
		if (!SQLWritePrivateProfileString(dsn, key, eq + 1, "ODBC.INI"))
			return 0;
	}
	return 1;
}
