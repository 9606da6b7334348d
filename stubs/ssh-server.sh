#!/usr/bin/env bash
# Stand-in for the remote SSH server that the tunnels go through: Debian's own sshd
# (openssh-server) on 127.0.0.1:2222 with a config and host key of its own, and a
# local account "tunnel" with the password "tunnel". Restarts it if it runs already.
set -euo pipefail
dir="${TMPDIR:-/tmp}/easytunnel-sshd"
mkdir -p "$dir" /run/sshd
id tunnel >/dev/null 2>&1 || useradd -m -s /bin/sh tunnel
echo tunnel:tunnel | chpasswd
[ -f "$dir/host_key" ] || ssh-keygen -q -t ed25519 -N '' -f "$dir/host_key"
cat > "$dir/sshd_config" <<CONF
Port 2222
ListenAddress 127.0.0.1
HostKey $dir/host_key
PidFile $dir/sshd.pid
PasswordAuthentication yes
KbdInteractiveAuthentication no
UsePAM yes
AllowTcpForwarding yes
CONF
if [ -f "$dir/sshd.pid" ]; then kill "$(cat "$dir/sshd.pid")" 2>/dev/null || true; sleep 1; fi
/usr/sbin/sshd -f "$dir/sshd_config"
