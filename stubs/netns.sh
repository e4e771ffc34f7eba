#!/usr/bin/env bash
# The project's own test hosts: network namespace abpc (the PC, 10.77.0.1/24) and abphone (the phone,
# 10.77.0.2/24) joined by a veth pair, with this machine's host name mapped to the PC's address inside abpc.
# Usage: bash stubs/netns.sh up | down
set -e
case "${1:-up}" in
  up)
    ip netns add abpc
    ip netns add abphone
    ip link add abpc0 type veth peer name abphone0
    ip link set abpc0 netns abpc
    ip link set abphone0 netns abphone
    ip -n abpc addr add 10.77.0.1/24 broadcast 10.77.0.255 dev abpc0
    ip -n abphone addr add 10.77.0.2/24 broadcast 10.77.0.255 dev abphone0
    for ns in abpc abphone; do ip -n $ns link set lo up; done
    ip -n abpc link set abpc0 up
    ip -n abphone link set abphone0 up
    mkdir -p /etc/netns/abpc /etc/netns/abphone
    printf '127.0.0.1 localhost\n10.77.0.1 %s\n' "$(hostname)" > /etc/netns/abpc/hosts
    printf '127.0.0.1 localhost\n10.77.0.2 %s\n' "$(hostname)" > /etc/netns/abphone/hosts
    ;;
  down)
    ip netns del abpc 2>/dev/null || true
    ip netns del abphone 2>/dev/null || true
    rm -rf /etc/netns/abpc /etc/netns/abphone
    ;;
esac
