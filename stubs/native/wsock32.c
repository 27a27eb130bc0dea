/* Stand-in for Windows' wsock32.dll (ntohs, htons), built as libwsock32.so so that Mono finds it
   for DllImport("wsock32.dll"). Both swap the two low bytes. */
int ntohs(int netshort) { return ((netshort >> 8) & 0xFF) | ((netshort & 0xFF) << 8); }
int htons(int netshort) { return ((netshort >> 8) & 0xFF) | ((netshort & 0xFF) << 8); }
