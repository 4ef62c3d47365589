# Example script for the host stand-in: mono out/host/host.exe stubs/host/example.sml
# Start the engine in the panel first (it sends S1F13; the host answers S1F14 by itself).
sleep 1500
# S1F17 Request ON-LINE (no body)
S1F17 W
.
# S2F41 Host Command: RCMD (9 characters), 6 parameters and a list of wafers (none here)
S2F41 W
<L [2]
  <A "PP-SELECT">
  <L [7] <A "LOT001"> <A "PPID01"> <A "1"> <A "2"> <A "3"> <A "4">
    <L [0]>
  >
>
.
# a malformed S2F41 body in hex (the handler's decode-error branch)
raw S2F41 41 05 53
# wait for the CarrierArrived event report (CEｲﾍﾞﾝﾄ情報 or the WP scenario sends it)
wait S6F11 ceid=3001
quit
