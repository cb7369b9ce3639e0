/* Stand-in for coredll.dll, the system library of Windows CE, which the desktop does not have.
   It holds the two calls the program makes on this platform: the idle-timer reset and the LED
   (vibrator) switch. Neither device exists here, so each does nothing and reports success. */
void SystemIdleTimerReset(void) {}
int NLedSetDevice(int deviceId, void *info) { (void)deviceId; (void)info; return 1; }
