/* Stand-in for the one kernel32 call that 007 Spotlight makes (Logger.DoLog -> GetLocalTime),
 * which Mono can't load off Windows. Built by 007_Spotlight/src/Spotlight.vbproj as
 * libkernel32.so beside Spotlight.dll, where Mono finds it for Declare ... Lib "kernel32".
 * Fills the caller's SYSTEMTIME (eight 16-bit fields, MainModule.vb) with the local time. */
#include <sys/time.h>
#include <time.h>

typedef struct {
	short wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds;
} SYSTEMTIME;

void GetLocalTime(SYSTEMTIME *st)
{
	struct timeval tv;
	struct tm tm;

	gettimeofday(&tv, NULL);
	localtime_r(&tv.tv_sec, &tm);
	st->wYear = (short)(tm.tm_year + 1900);
	st->wMonth = (short)(tm.tm_mon + 1);
	st->wDayOfWeek = (short)tm.tm_wday;
	st->wDay = (short)tm.tm_mday;
	st->wHour = (short)tm.tm_hour;
	st->wMinute = (short)tm.tm_min;
	st->wSecond = (short)tm.tm_sec;
	st->wMilliseconds = (short)(tv.tv_usec / 1000);
}
